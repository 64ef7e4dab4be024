using System.Globalization;
using System.Text;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Okumura result: Value is the loss in dB below the free-space field (free-space field less
    /// the Okumura field), as the other models give it.
    /// </summary>
    internal class OkPropagationModelResult : IPropagationModelResult
    {
        private const string CsvHeader = "Loss (dB),Error Number,Is Error,Error Message";

        public OkPropagationModelResult()
        {
            ErrorMessage = string.Empty;
        }

        public double Value { get; internal set; }

        public bool IsValueLoss_dB { get { return true; } }

        public bool IsError { get; internal set; }

        public string ErrorMessage { get; internal set; }

        public int ErrorNum { get; internal set; }

        public string GetCsvHeader()
        {
            return CsvHeader;
        }

        public string GetCsv()
        {
            var sb = new StringBuilder();
            sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3}", Value, ErrorNum, IsError, ErrorMessage);
            return sb.ToString();
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "OkPropagationModelResult: loss={0} dB, error num={1}, is error={2}, error msg={3}", Value, ErrorNum, IsError, ErrorMessage);
        }
    }
}
