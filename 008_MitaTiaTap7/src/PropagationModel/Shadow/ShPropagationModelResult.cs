/*
 * Carries one shadow evaluation: Value plus the error fields. It starts at zero with no error, and
 * its setters are internal. IsValueLoss_dB reports false, so Value is not flagged as a dB loss.
 * GetCsv writes the same four columns that CsvHeader names, in the same order.
 */
namespace MitaTia.Tap7.PropagationModel.Shadow
{
    using System.Globalization;
    using System.Text;

    using MitaTia.Tap7.Common.Utility;

    /// <summary>
    /// Sh model result.
    /// </summary>
    internal class ShPropagationModelResult : IPropagationModelResult
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ShPropagationModelResult"/> class.
        /// </summary>
        public ShPropagationModelResult()
        {
            // The defaults describe a successful result with value 0.
            Value = 0.0;
            IsError = false;
            ErrorMessage = string.Empty;
            ErrorNum = 0;
        }

        #region IPropagationModelResult Members

        public double Value { get; internal set; }

        public bool IsValueLoss_dB
        {
            // Always false for this result type, unlike the rounded obstacle result.
            get { return false; }
        }

        /// <inheritdoc cref="MitaTia.Tap7.PropagationModel.IPropagationModelResult.IsError"/>
        public bool IsError { get; internal set; }

        /// <inheritdoc cref="MitaTia.Tap7.PropagationModel.IPropagationModelResult.ErrorMessage"/>
        public string ErrorMessage { get; internal set; }

        /// <inheritdoc cref="MitaTia.Tap7.PropagationModel.IPropagationModelResult.ErrorNum"/>
        public int ErrorNum { get; internal set; }

        /// <inheritdoc/>
        public string GetCsvHeader()
        {
            return CsvHeader;
        }

        /// <inheritdoc/>
        public string GetCsv()
        {
            var csv = new StringBuilder();
            // Invariant culture fixes the decimal separator, and the column order must match
            // CsvHeader.
            csv.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", Value, ErrorNum, IsError, ErrorMessage);
            return csv.ToString();
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            var sb = new StringBuilder();
            // The argument order is Value, IsError, ErrorMessage, ErrorNum, so {3} prints
            // ErrorNum.
            sb.AppendFormat(
                CultureInfo.InvariantCulture,
                "ShPropagationModelResult: shadow ratio={0} dB, error num={3}, is error={1}, error msg={2}",
                Value,
                IsError,
                ErrorMessage,
                ErrorNum);

            return sb.ToString();
        }

        #endregion

        #region Implementation

        /// <summary>
        /// These must match exactly the outputs of <see cref="GetCsv"/>
        /// </summary>
        private const string CsvHeader = "Shadow Ratio,Error Number,Is Error,Error Message";
        #endregion
    }
}
