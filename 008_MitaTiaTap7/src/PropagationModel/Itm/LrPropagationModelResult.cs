/*
 * Holds the outputs of one Longley-Rice evaluation and renders them as text. Evaluate fills the
 * properties through their internal setters. ErrorNum drives everything error-related: IsError and
 * ErrorMessage are computed from it on each read rather than stored. GetCsv and GetCsvHeader form
 * a matched pair of nine comma-separated columns, and ToString gives a shorter one-line summary.
 */
using System.Diagnostics.Contracts;
using System.Globalization;
using System.Text;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel.Itm
{
    internal class LrPropagationModelResult : IPropagationModelResult, ICsv
    {
        private const string CsvHeader = "Loss (dB),Delta Height (m),General Elevation (m),Transmitter Effective Height (m),Receiver Effective Height (m),LR-ITM Propagation Mode,Error Number,Is Error,Error Message";

        #region Longley-Rice result properties

        public double DeltaH { get; internal set; }

        public double GeneralElevation { get; internal set; } 

        public double TxEffectiveHeight { get; internal set; }

        public double RxEffectiveHeight { get; internal set; }

        public int ErrorNum { get; internal set; }

        public LrPropagationMode PropagationMode { get; internal set; }
        #endregion

        public string ErrorNumToString()
        {
            string str;

            // Codes 0 to 3 each get a fixed text. Every other value, including the int.MaxValue
            // that Evaluate sets when the library call throws, takes the default branch.
            switch (ErrorNum)
            {
                case 0:
                    str = "No Error";
                    break;
                case 1: //    Warning - some parameters are nearly out of range
                    str = "Warning: Some parameters are nearly out of range. Results should be used with caution.";
                    break;
                case 2: //    Note - default parameters have been substituted for impossible ones
                    str = "Note: Default parameters have been substituted for impossible ones.";
                    break;
                case 3: //    Warning - some parameters are out of range
                    str = "Warning: A combination of parameters is out of range. Results are probably invalid.";
                    break;
                default: // generic error
                    str = "Warning: Some parameters are out of range. Results are probably invalid.";
                    break;
            }
            
            return str;
        }


        #region IPropagationModelResult members

        public double Value { get; internal set; }

        public bool IsValueLoss_dB { get { return true; } }

        /// <summary>
        /// Any nonzero code counts as an error here, so the warning and note codes 1 to 3 also
        /// report true.
        /// </summary>
        public bool IsError { get { return ErrorNum != 0; } }

        public string ErrorMessage { get { return ErrorNumToString(); } }

        public string GetCsv()
        {
            var sb = new StringBuilder();
            // Invariant culture keeps '.' as the decimal separator on every locale, so the values
            // parse the same everywhere. The argument order must match the column order in
            // CsvHeader.
            sb.AppendFormat(CultureInfo.InvariantCulture, "{0},{1},{2},{3},{4},{5},{6},{7},{8}",
                Value,
                DeltaH,
                GeneralElevation,
                TxEffectiveHeight,
                RxEffectiveHeight,
                LrPropagationModeExtensions.EnumToString(PropagationMode),
                ErrorNum,
                IsError,
                ErrorMessage);

            return sb.ToString();
        }

        public string GetCsvHeader()
        {
            return CsvHeader;
        }

        public override string ToString()
        {
            var sb = new StringBuilder();

            // The format indices are not in argument order: {3} takes DeltaH and {1} takes
            // IsError. Reordering the arguments therefore changes which value lands in each slot.
            sb.AppendFormat(CultureInfo.InvariantCulture, 
                            "LrPropagationModelResult: loss={0} dB, deltaH={3} m, general elevation={4} m, propagation mode={5}, error num={6}, is error={1}, error msg={2}",
                Value, IsError, ErrorMessage, DeltaH, GeneralElevation, LrPropagationModeExtensions.EnumToString(PropagationMode), ErrorNum);

            return sb.ToString();
        }
        #endregion

    }
}
