using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;

using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Antenna gain units and conversion.</summary>
    public sealed class AntennaGain
    {
        // User-selectable antenna gain modes
        public const string DBD = "dBd";
        public const string DBI = "dBi";
        public const string REL = "REL";

        private static readonly string[] SupportedGainUnitsList = new string[] { DBD, DBI, REL };

        /// <summary>Convert the gain between units</summary>
        /// <param name="g">Gain in current units</param>
        /// <param name="inUnits">Current units</param>
        /// <param name="outUnits">Units to convert to</param>
        /// <returns>Item1 = converted gain, Item2 = success/failure, Item3 = error message if conversion fails, else String.Empty</returns>
        public static Tuple<double, bool, string> ConvertGain(double g, string inUnits, string outUnits)
        {
            bool isOk = true;
            string strError = String.Empty;

            double intermediateResult = double.MinValue;

            // Convert in to dBd format
            if (DBI.Equals(inUnits, StringComparison.OrdinalIgnoreCase))
            {
                // dBi and dBd differ by a fixed 2.15 dB, so every input is normalised to dBd
                // first.
                intermediateResult = g - 2.15;
            }
            else if (DBD.Equals(inUnits, StringComparison.OrdinalIgnoreCase))
            {
                intermediateResult = g;
            }
            else if (REL.Equals(inUnits, StringComparison.OrdinalIgnoreCase))
            {
                // REL is a linear ratio; 1.0 maps exactly to 0 dB, and zero or negative ratios
                // give negative infinity or NaN from Log10.
                intermediateResult = g.EqualsWithTolerance(1.0) ? 0.0 : 10.0 * System.Math.Log10(g);
            }
            else
            {
                isOk = false;
                strError = "Unknown antenna gain input units: " + inUnits;
                NLog.LogManager.GetCurrentClassLogger().Error(strError);
            }

            // Convert into output units
            double result = double.MinValue;
            if (isOk)
            {
                if (DBI.Equals(outUnits, StringComparison.OrdinalIgnoreCase))
                {
                    result = intermediateResult + 2.15;
                }
                else if (DBD.Equals(outUnits, StringComparison.OrdinalIgnoreCase))
                {
                    result = intermediateResult;
                }
                else if (REL.Equals(outUnits, StringComparison.OrdinalIgnoreCase))
                {
                    // Inverse of the REL input step, e.g. 3 dBd gives 10^0.3, about 1.995.
                    result = intermediateResult.EqualsWithTolerance(0.0) ? 1.0 : System.Math.Pow(10.0, 0.1 * intermediateResult);
                }
                else
                {
                    isOk = false;
                    strError = "Unknown antenna gain output units: " + outUnits;
                    NLog.LogManager.GetCurrentClassLogger().Error(strError);
                }
            }

            // On failure the gain is double.MinValue and the message is set, so callers must check
            // the flag rather than the value.
            return new Tuple<double, bool, string>(result, isOk, strError);
        }

        /// <summary>Get a list of all supported units.</summary>
        /// <returns>List of all units capable of supporting conversions.</returns>
        public static IEnumerable<string> SupportedUnits
        {
            get
            {
                // Did not want to expose all of the literal strings, so adding one line of superfluous code here
                // instead of having the public property directly reference the array initializer strings.
                return SupportedGainUnitsList;
            }
        }

        /// <summary>Get default antenna gain units</summary>
        public static string DefaultUnits { get { return DBD; } }

        /// <summary>Determine if units are supported.</summary>
        /// <param name="units">Units of interest</param>
        /// <returns>True if units are supported, else false</returns>
        public static bool AreUnitsSupported(string units)
        {
            bool result = !String.IsNullOrWhiteSpace(units) &&
                SupportedGainUnitsList.Any((u) => u.Equals(units, StringComparison.OrdinalIgnoreCase));
            return result;
        }

        /// <summary>
        /// Returns the input text unchanged when it is blank or not a number; unknown units are not
        /// detected, and the double.MinValue failure value is rounded and formatted.
        /// </summary>
        public static string ConvertUnits(string inValueStr, string oldUnits, string newUnits, 
            int iRoundDigits, string format, IFormatProvider formatter)
        {
            if (String.IsNullOrWhiteSpace(inValueStr) || String.IsNullOrWhiteSpace(oldUnits) || String.IsNullOrWhiteSpace(newUnits)) { return inValueStr; }

            double inValue;
            if (!Double.TryParse(inValueStr, NumberStyles.Float | NumberStyles.AllowThousands, formatter, out inValue)) { return inValueStr; }

            var result = ConvertGain(inValue, oldUnits, newUnits);
            var val = result.Item1;
            val = System.Math.Round(val, iRoundDigits);
            var valueStr = val.ToString(format, formatter);
            return valueStr;
        }

        public static string ConvertUnits(string inValueStr, string oldUnits, string newUnits, int iRoundDigits, string format)
        {
            return ConvertUnits(inValueStr, oldUnits, newUnits, iRoundDigits, format, Thread.CurrentThread.CurrentCulture);
        }
    }
}
