/*
 * Carries one shadow fixed angle outcome: a shadow ratio rather than a loss, which IsValueLoss_dB
 * reports as false, plus error fields and CSV and text renderings. Setters are internal to the
 * assembly.
 */
using System.Globalization;
using MitaTia.Tap7.Common.Utility;
using System.Text;

namespace MitaTia.Tap7.PropagationModel.Shadow
{
    internal class SfPropagationModelResult : IPropagationModelResult
    {
        public SfPropagationModelResult()
        {
            Value = 0.0;
            IsError = false;
            ErrorMessage = string.Empty;
            ErrorNum = 0;
        }

        public double Value { get; internal set; }

        public bool IsValueLoss_dB
        {
            get { return false; }
        }

        public bool IsError { get; internal set; }

        public string ErrorMessage { get; internal set; }

        public int ErrorNum { get; internal set; }

        /// <summary>
        /// GetCsv writes fields in this header's order.
        /// </summary>
        private const string CsvHeader = "Shadow Ratio,Error Number,Is Error,Error Message";

        public string GetCsvHeader()
        {
            return CsvHeader;
        }

        public string GetCsv()
        {
            var sb = new StringBuilder();
            // Invariant culture keeps the decimal separator a period.
            sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3}",
                            Value, ErrorNum, IsError, ErrorMessage);
            return sb.ToString();
        }

        public override string ToString()
        {
            var sb = new StringBuilder();
            // Placeholder numbers reorder the arguments so the text reads ratio, error number,
            // flag, then message.
            sb.AppendFormat(CultureInfo.InvariantCulture,
                            "SfPropagationModelResult: shadow ratio={0} dB, error num={3}, is error={1}, error msg={2}",
                            Value, IsError, ErrorMessage, ErrorNum);
            return sb.ToString();
        }
    }
}
