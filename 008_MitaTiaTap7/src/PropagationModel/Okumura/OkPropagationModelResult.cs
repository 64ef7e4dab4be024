using System.Globalization;
using System.Text;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Okumura result: Value is the field strength in dBuV, so IsValueLoss_dB is false.
    /// </summary>
    internal class OkPropagationModelResult : IPropagationModelResult
    {
        private const string CsvHeader = "Field (dBuV),Error Number,Is Error,Error Message";

        public OkPropagationModelResult()
        {
            ErrorMessage = string.Empty;
        }

        public double Value { get; internal set; }

        public bool IsValueLoss_dB { get { return false; } }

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
            return string.Format(CultureInfo.InvariantCulture, "OkPropagationModelResult: field={0} dBuV, error num={1}, is error={2}, error msg={3}", Value, ErrorNum, IsError, ErrorMessage);
        }
    }
}
