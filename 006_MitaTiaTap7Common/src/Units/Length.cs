using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;

using NLog;

using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Length (distance) calculations and unit conversion methods</summary>
    /// <remarks><para>See https://en.wikipedia.org/wiki/International_System_of_Units</para>
    /// <para>See https://en.wikipedia.org/wiki/Nautical_mile</para> 
    /// <para>See https://en.wikipedia.org/wiki/Mile</para> 
    /// <para>See https://en.wikipedia.org/wiki/Foot_(unit)</para>
    /// </remarks>
    public sealed class Length
    {
        /// <summary>
        /// The initializer reads the abbreviation properties below; they are plain getters, so
        /// order of declaration does not matter.
        /// </summary>
        public static String[] SupportedUnits { get; } = { MetersAbbreviation, KilometersAbbreviation,
                                                            FeetAbbreviation, MilesAbbreviation, NauticalMilesAbbreviation };

        public static String[] SupportedShortUnits { get; } = { MetersAbbreviation, FeetAbbreviation };

        private static IDictionary<string, string> _synonymToAbbreviation;

        #region Conversion methods.

        /// <summary>Get conversion factor from indicated units to meters.</summary>
        /// <param name="sunits">Distance units, e.g. 'km'</param>
        /// <returns>Conversion factor to meters.</returns>
        public static double GetToMetersConversion(string sunits)
        {
            var mult = 1.0;
            // Blank units fall back to a factor of one, so values are treated as already in
            // meters.
            if (String.IsNullOrWhiteSpace(sunits))
            {
                LogManager.GetCurrentClassLogger().Warn("Units string is null, empty, or whitespace");
                return mult;
            }

            string sabbr;
            if (SynonymToAbbreviation.TryGetValue(sunits.Trim(), out sabbr))
            {
                switch (sabbr)
                {
                    case "mm":
                        mult = 0.001;
                        break;

                    case "cm":
                        mult = 0.01;
                        break;

                    case "dm":
                        mult = 0.1;
                        break;

                    case "m":
                        mult = 1;
                        break;

                    case "km":
                        mult = 1000.0;
                        break;

                    case "ft":
                        // The factor differs from the exact foot length only in the last digits
                        // and is kept as written.
                        mult = 0.3048000000000022;
                        break;

                    case "mi":
                        mult = 1609.3440000000114;
                        break;

                    case "nm":
                        mult = 1852.0;
                        break;
                }
            }
            else
            {
                // Unknown units are only logged; the factor stays at one, so conversion silently
                // passes the value through.
                LogManager.GetCurrentClassLogger().Error("Unknown units string {0}", sunits);
            }

            return mult;
        }

        /// <summary>Convert length units.</summary>
        /// <param name="din">Value to be converted.</param>
        /// <param name="inUnits">Current units.</param>
        /// <param name="outUnits">Units to be converted to.</param>
        /// <returns>Converted value.</returns>
        public static double ConvertUnits(double din, string inUnits, string outUnits)
        {
            double multIn = GetToMetersConversion(inUnits);
            double multOut = GetToMetersConversion(outUnits);
            // Both sides go through meters, e.g. 1 mi to km is 1609.344 / 1000 = 1.609344.
            double dout = (din * multIn) / multOut;
            return dout;
        }

        /// <summary>Convert a string into a distance in meters, convert using indicated units.</summary>
        /// <param name="s">String upon which to perform the conversion.</param>
        /// <param name="errorValue">The value to be returned upon error.</param>
        /// <param name="errorTag">Used for logging error message.</param>
        /// <returns>Distance in meters, or the error value upon error.</returns>
        public static double Convert(string s, double errorValue, string errorTag)
        {
            string sunits;
            double d = TextConverter.ConvertWithUnits(s, out sunits, errorValue, errorTag);

            // Did text converter return an error value?
            if (System.Math.Abs(d - errorValue) > 1e-8)
            {
                // No error so convert
                double mult = GetToMetersConversion(sunits);
                d *= mult;
            }
            return d;
        }

        #endregion Conversion methods.

        #region Supported units.

        /// <summary>Synonyms to abbreviation map (for distance units strings).</summary>
        public static IDictionary<string, string> SynonymToAbbreviation
        {
            get
            {
                // Built lazily without locking; concurrent first calls may each build a map, but
                // every build is identical.
                if (_synonymToAbbreviation == null)
                {
                    // Case-insensitive keys, so "Feet" and "KM" resolve as well.
                    var lkup = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                    lkup["m"] = "m";
                    lkup["meter"] = "m";
                    lkup["meters"] = "m";
                    // An empty suffix maps to meters, so a number with no units from the text
                    // converter is read as meters.
                    lkup[""] = "m";

                    lkup["dm"] = "dm";
                    lkup["decimeter"] = "dm";
                    lkup["decimeters"] = "dm";

                    lkup["cm"] = "cm";
                    lkup["centimeter"] = "cm";
                    lkup["centimeters"] = "cm";

                    lkup["mm"] = "mm";
                    lkup["millimeter"] = "mm";
                    lkup["millimeters"] = "mm";

                    lkup["km"] = "km";
                    lkup["kilometer"] = "km";
                    lkup["kilometers"] = "km";

                    lkup["ft"] = "ft";
                    lkup["foot"] = "ft";
                    lkup["feet"] = "ft";

                    lkup["mi"] = "mi";
                    lkup["mile"] = "mi";
                    lkup["miles"] = "mi";

                    // "nm" here means nautical miles, not nanometers.
                    lkup["nm"] = "nm";
                    lkup["nauticalmile"] = "nm";
                    lkup["nauticalmiles"] = "nm";

                    _synonymToAbbreviation = lkup;
                }

                return _synonymToAbbreviation;
            }
        }

        /// <summary>Get default short distance units.</summary>
        public static String DefaultShortUnits { get { return MetersAbbreviation; } }
        public static String DefaultLongUnits { get { return KilometersAbbreviation; } }

        /// <summary>Determine if units are supported.</summary>
        /// <param name="units">Units of interest</param>
        /// <returns>True if units are supported, else false</returns>
        public static bool AreShortUnitsSupported(string units)
        {
            bool result = !String.IsNullOrWhiteSpace(units) &&
                SupportedShortUnits.Any((u) => u.Equals(units, StringComparison.OrdinalIgnoreCase));
            return result;
        }

        /// <summary>Determine if units are supported.</summary>
        /// <param name="units">Units of interest</param>
        /// <returns>True if units are supported, else false</returns>
        public static bool AreUnitsSupported(string units)
        {
            bool result = !String.IsNullOrWhiteSpace(units) &&
                SupportedUnits.Any((u) => u.Equals(units, StringComparison.OrdinalIgnoreCase));
            return result;
        }

        public static String MetersAbbreviation { get { return "m"; } }
        public static String KilometersAbbreviation { get { return "km"; } }
        public static String FeetAbbreviation { get { return "ft"; } }
        public static String MilesAbbreviation { get { return "mi"; } }
        public static String NauticalMilesAbbreviation { get { return "nm"; } }

        #endregion Supported units.

        public static string ConvertUnits(string inValueStr, string oldUnits, string newUnits, int iRoundDigits, string format, IFormatProvider formatter)
        {
            if (String.IsNullOrWhiteSpace(inValueStr) || String.IsNullOrWhiteSpace(oldUnits) || String.IsNullOrWhiteSpace(newUnits)) { return inValueStr; }

            double inValue;
            if (!Double.TryParse(inValueStr, NumberStyles.Float | NumberStyles.AllowThousands, formatter, out inValue)) { return inValueStr; }

            var val = ConvertUnits(inValue, oldUnits, newUnits);
            val = System.Math.Round(val, iRoundDigits);
            var valueStr = val.ToString(format, formatter);
            return valueStr;
        }

        public static string ConvertUnits(string inValueStr, string oldUnits, string newUnits, int iRoundDigits, string format)
        {
            return ConvertUnits(inValueStr, oldUnits, newUnits, iRoundDigits, format, Thread.CurrentThread.CurrentCulture);
        }

        /// <summary>This conversion method is used to convert FROM various units TO meters.</summary>
        /// <param name="d">Value in units</param>
        /// <param name="units">Units</param>
        /// <returns>Distance converted from specified units into meters.</returns>
        public static double ToMeters(double d, string units)
        {
            return d * GetToMetersConversion(units);
        }

        /// <summary>This conversion method is used to convert FROM meters TO various units.</summary>
        /// <param name="d_m">Value in meters</param>
        /// <param name="units">Units</param>
        /// <returns>Distance converted from meters into specified units.</returns>
        public static double FromMeters(double d_m, string units)
        {
            // Unknown or blank units give a factor of one, so division never hits zero from this
            // lookup.
            return d_m / GetToMetersConversion(units);
        }
    }
}
