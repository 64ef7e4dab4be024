/*
 * Carries one Bullington evaluation outcome: a loss value in dB plus error fields, with CSV and
 * text renderings. Setters are internal, so code outside the assembly can only read the values.
 */
using System.Globalization;
using MitaTia.Tap7.Common.Utility;
using System.Text;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
    internal class BuPropagationModelResult : IPropagationModelResult
    {
        /// <summary>
        /// Defaults describe a successful zero loss with an empty message.
        /// </summary>
        public BuPropagationModelResult()
        {
            Value = 0.0;
            IsError = false;
            ErrorMessage = string.Empty;
            ErrorNum = 0;
        }

        public double Value { get; internal set; }

        public bool IsValueLoss_dB
        {
            get { return true; }
        }

        public bool IsError { get; internal set; }

        public string ErrorMessage { get; internal set; }

        public int ErrorNum { get; internal set; }

        /// <summary>
        /// GetCsv writes its fields in the same order as this header.
        /// </summary>
        private const string CsvHeader = "Loss (dB),Error Number,Is Error,Error Message";

        public string GetCsvHeader()
        {
            return CsvHeader;
        }

        public string GetCsv()
        {
            var sb = new StringBuilder();
            // Invariant culture keeps the decimal separator a period regardless of thread culture.
            sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3}",
                            Value, ErrorNum, IsError, ErrorMessage);
            return sb.ToString();
        }

        public override string ToString()
        {
            var sb = new StringBuilder();
            // Placeholder numbers reorder the arguments so the text reads loss, error number,
            // flag, then message.
            sb.AppendFormat(CultureInfo.InvariantCulture,
                            "BuPropagationModelResult: loss={0} dB, error num={3}, is error={1}, error msg={2}",
                            Value, IsError, ErrorMessage, ErrorNum);
            return sb.ToString();
        }
    }
}
