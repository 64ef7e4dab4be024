/*
 * Carries one rounded obstacle evaluation: the loss in dB plus the error fields. A new result
 * starts at zero loss with no error, and only code in this assembly can change it. GetCsv and
 * GetCsvHeader emit the same four columns in the same order, so header and data rows line up.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    using System.Globalization;
    using System.Text;

    using MitaTia.Tap7.Common.Utility;

    /// <summary>
    /// Rounded Obstacle model result.
    /// </summary>
    internal class RoPropagationModelResult : IPropagationModelResult
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RoPropagationModelResult"/> class.
        /// </summary>
        public RoPropagationModelResult()
        {
            // The defaults describe a successful result with zero loss.
            Value = 0.0;
            IsError = false;
            ErrorMessage = string.Empty;
            ErrorNum = 0;
        }

        #region IPropagationModelResult Members

        public double Value { get; internal set; }
        /// <summary>
        /// Always true, marking Value as a loss in dB.
        /// </summary>
        public bool IsValueLoss_dB { get { return true; } }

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
            // Invariant culture keeps a period as the decimal separator whatever the machine
            // locale is. The column order must stay in step with CsvHeader.
            csv.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", Value, ErrorNum, IsError, ErrorMessage);
            return csv.ToString();
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            var sb = new StringBuilder();
            // Placeholder numbers follow the argument list, not the text order: {3} prints
            // ErrorNum before {1} IsError and {2} ErrorMessage.
            sb.AppendFormat(
                CultureInfo.InvariantCulture,
                "RoPropagationModelResult: loss={0} dB, error num={3}, is error={1}, error msg={2}",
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
        private const string CsvHeader = "Loss (dB),Error Number,Is Error,Error Message";

        #endregion
    }
}
