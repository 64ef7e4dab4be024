using System;
using System.Collections.Generic;
using System.Linq;

using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Angle calculation and conversion methods.</summary>
    /// <remarks><para>Arc-minute (arcminute) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one degree.</para>
    /// <para>Arc-second (arcsecond) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one arcminute.</para></remarks>
    public sealed class Angle
    {
        #region Static members

        /// <summary>
        /// Both ends are exclusive, so exactly -360 and 360 fall outside the range.
        /// </summary>
        public static readonly NumericRange<double> DegRange = new NumericRange<double>(-360.0, false, 360.0, false);
        public static readonly NumericRange<double> RadRange = new NumericRange<double>(-2.0 * System.Math.PI, false, 2.0 * System.Math.PI, false);

        /// <summary>Wrap decimal degrees into range [0,360).</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <returns>Angle in decimal degrees mapped to range [0,360).</returns>
        public static double WrapRange360Deg(double angDeg)
        {
            // Repeated subtraction keeps the result exact for moderate inputs, e.g. 725 becomes
            // 365 and then 5; very large magnitudes take proportionally many iterations.
            while (angDeg >= 360.0) { angDeg -= 360.0; }
            // Negative inputs step upward, e.g. -30 becomes 330, so the result is never negative.
            while (angDeg < 0.0) { angDeg += 360.0; }
            return angDeg;
        }

        #endregion static members

        #region Format strings

        public static int SignificantDigits { get { return 6; } } // Decimal digits in fraction for Dd
        public static int SecondsSignificantDigits { get { return 2; } } // Decimal digits in fraction for Dms
        public static int MinutesSignificantDigits { get { return 4; } } // Decimal digits in fraction for Dm

        public static string DmsFormat { get; private set; }
        public static string DmFormat { get; private set; }
        public static string DdFormat { get; private set; }

        public static char[] DmsDelimiters = new char[] { ' ', ':' };

        public static string DdFixedPointFormat { get; private set; }
        public static string MinFixedPointFormat { get; private set; }
        public static string SecFixedPointFormat { get; private set; }

        static Angle()
        {
            // With six digits this yields "0.######", so trailing zeros are dropped, e.g. 12.5
            // formats as "12.5".
            DdFixedPointFormat = "0." + new String('#', SignificantDigits);
            MinFixedPointFormat = "0." + new String('#', MinutesSignificantDigits);
            SecFixedPointFormat = "0." + new String('#', SecondsSignificantDigits);
            // The doubled braces survive as single braces, giving "{0} {1} {2:0.##}" for degrees,
            // minutes and seconds.
            DmsFormat = String.Format("{{0}} {{1}} {{2:{0}}}", SecFixedPointFormat);
            DmFormat = String.Format("{{0}} {{1:{0}}}", MinFixedPointFormat);
            DdFormat = String.Format("{{0:{0}}}", DdFixedPointFormat);
        }

        #endregion Format strings

        #region Formatting methods

        /// <summary>Convert angle from degree/minute/second representation to decimal degree.</summary>
        /// <param name="deg">Degree, can be negative.</param>
        /// <param name="min">Minute, just the positive part, or carrying the sign when the degree is 0.</param>
        /// <param name="sec">Second, just the positive part, or carrying the sign when the degree is 0.</param>
        /// <returns>Angle in Dms converted to decimal Dd.</returns>
        public static double DmsToDouble(int deg, int min, double sec)
        {
            // The sign is taken from degrees; an angle between 0 and -1 degree comes with 0 degrees
            // and its sign on the minutes and seconds, as ParseDms gives "-0 30 15".
            int sign = deg < 0 ? -1 : 1;
            // Example: 36 45 30 gives 36 + (30/60 + 45)/60 = 36.758333.
            double result = System.Math.Abs(deg) + ((((sec / 60.0) + min) / 60.0));
            return sign * result;
        }

        /// <summary>Convert angle from degree/minute representation to decimal degree.</summary>
        /// <param name="deg">Degree, can be negative.</param>
        /// <param name="min">Minute, just the positive part, or carrying the sign when the degree is 0.</param>
        /// <returns>Angle in Dm converted to decimal Dd.</returns>
        public static double DmToDouble(int deg, double min)
        {
            int sign = deg < 0 ? -1 : 1;
            double result = System.Math.Abs(deg) + (min / 60.0);
            return sign * result;
        }

        /// <summary>Format decimal degree latitude angle as degree-minute-second.</summary>
        /// <param name="angDeg">Angle in decimal degrees to be formatted.</param>
        /// <param name="formatProvider">Locale-specific provider.</param>
        /// <returns>Decimal degree latitude angle as degree-minute-second.</returns>
        public static string FormatDegToDms(double angDeg, IFormatProvider formatProvider)
        {
            var dms = DdToDms(angDeg);
            string str = String.Format(formatProvider, DmsFormat, dms.Item1, dms.Item2, dms.Item3);
            if (angDeg < 0.0 && dms.Item1 == 0) { str = "-" + str; }
            return str;
        }

        /// <summary>Format decimal degree latitude angle as degree-minute.</summary>
        /// <param name="angDeg">Angle in decimal degrees to be formatted.</param>
        /// <param name="formatProvider">Locale-specific provider.</param>
        /// <returns>Decimal degree latitude angle as degree-minute.</returns>
        public static string FormatDegToDm(double angDeg, IFormatProvider formatProvider)
        {
            var dm = DdToDm(angDeg);
            string str = String.Format(formatProvider, DmFormat, dm.Item1, dm.Item2);
            if (angDeg < 0.0 && dm.Item1 == 0) { str = "-" + str; }
            return str;
        }

        /// <summary>Format decimal degree latitude angle as degree-decimal.</summary>
        /// <param name="angDeg">Angle in decimal degrees to be formatted.</param>
        /// <param name="formatProvider">Locale-specific provider.</param>
        /// <returns>Decimal degree latitude angle as degree-decimal.</returns>
        public static string FormatDegToDd(double angDeg, IFormatProvider formatProvider)
        {
            return String.Format(formatProvider, DdFormat, angDeg);
        }

        /// <summary>Format decimal degree latitude angle as degree-minute-second.</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <param name="angleFormat">Angle format enum.</param>
        /// <returns>Decimal degree latitude angle in degree-minute-second.</returns>
        public static string FormatDeg(double angDeg, AngleFormat angleFormat, IFormatProvider formatProvider)
        {
            if (angleFormat == AngleFormat.DecDeg) { return FormatDegToDd(angDeg, formatProvider); }
            else if (angleFormat == AngleFormat.DegMin) { return FormatDegToDm(angDeg, formatProvider); }
            return FormatDegToDms(angDeg, formatProvider);
        }

        /// <summary>Convert decimal degree to degree-minute-second.</summary>
        /// <param name="angDeg">Angle in decimal degree to be converted.</param>
        /// <returns>Angle converted to a degree-minute-second.</returns>
        public static Tuple<int, int, double> DdToDms(double angDeg)
        {
            // Sign is recorded separately so minutes and seconds are always non-negative; for
            // inputs between 0 and -1 the degree part becomes 0, so the formatting methods add
            // the minus sign themselves.
            int sign = System.Math.Sign(angDeg);
            angDeg = System.Math.Abs(angDeg);

            //Decimal degrees = whole number of degrees,  
            //plus a decimal part of a degree  
            //Example: 36.75  
            double d;
            // The cast truncates toward zero; with the absolute value taken first this is the
            // floor. Example: 36.75 gives 36, then 0.75*60 = 45 minutes, 0 seconds.
            d = (int)(angDeg);
            double deg = (angDeg - d) * 60;
            var deg_int = (int)deg;
            // Seconds are not rounded here; a value that would display as 60 is carried into the
            // minutes, and 60 minutes into the degrees.
            double sec_d = (deg - deg_int) * 60;
            if (System.Math.Round(sec_d, SecondsSignificantDigits, MidpointRounding.AwayFromZero) >= 60.0) { sec_d = 0.0; deg_int++; }
            if (deg_int >= 60) { deg_int -= 60; d++; }
            d = sign * d;

            return new Tuple<int, int, double>((int)d, deg_int, sec_d);
        }

        /// <summary>Convert decimal degree to degree-minute.</summary>
        /// <param name="angDeg">Angle in decimal degree to be converted.</param>
        /// <returns>Angle converted to a degree-minute.</returns>
        public static Tuple<int, double> DdToDm(double angDeg)
        {
            int sign = System.Math.Sign(angDeg);
            angDeg = System.Math.Abs(angDeg);

            //Decimal degrees = whole number of degrees,  
            //plus a decimal part of a degree  
            //Example: 36.75  
            double d;
            // Example: -36.75 gives degree -36 and minutes 45.0.
            d = (int)(angDeg);
            double deg = (angDeg - d) * 60;
            d = sign * d;

            return new Tuple<int, double>((int)d, deg);
        }
        
        #endregion Formatting methods

        #region Parsing methods

        /// <summary>Parse a string into a degree-minute-second.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum absolute degree value.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <returns>Parsed result contents:<para><code>Item 1:</code> Success or failure</para><para><code>Item 2:</code> Degree</para><para><code>Item 3:</code> Minute</para><para><code>Item 4:</code> Second</para><para><code>Item 5:</code> Direction flag character, typically NSEW if optional and if parsed, else null.</para></returns>
        public static Tuple<bool, int, int, double, char> ParseDms(string str, int degreeMax, IEnumerable<char> validDirectionFlags)
        {
            return ParseDms(str, degreeMax, validDirectionFlags, DmsDelimiters);
        }

        /// <summary>Parse a string into a degree-minute-second.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum value for degree.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <param name="delimiters">Field delimiters.</param>
        /// <returns>Parsed result contents:<para><code>Item 1:</code> Success or failure</para><para><code>Item 2:</code> Degree</para><para><code>Item 3:</code> Minute</para><para><code>Item 4:</code> Second</para><para><code>Item 5:</code> Direction flag character, typically NSEW if optional and if parsed, else null.</para></returns>
        public static Tuple<bool, int, int, double, char> ParseDms(string str, int degreeMax, IEnumerable<char> validDirectionFlags, IEnumerable<char> delimiters)
        {
            // Null, empty or whitespace input fails at once, which also keeps the last-character
            // lookup below from running on an empty string.
            if(String.IsNullOrWhiteSpace(str)) { return new Tuple<bool, int, int, double, char>(false, 0, 0, 0.0, ' '); }

            bool isOk = false;
            int deg = 0;
            int min = 0;
            double sec = 0.0;
            char c = default(char);

            str = str.Trim();

            // Only a trailing direction flag is recognised; a leading one leaves the degree group
            // unparseable.
            char lastchar = str[str.Length - 1];
            if(!Char.IsDigit(lastchar))
            {
                if(validDirectionFlags.Contains(lastchar))
                {
                    c = lastchar;
                    // TrimEnd removes every trailing copy of the flag, e.g. "10 20 30NN" loses
                    // both letters.
                    str = str.TrimEnd(lastchar);
                }
            }

            // Parse within groups. Degree group is required, minute and second groups are optional.
            var separators = delimiters.ToArray();
            var strs = str.Split(separators, StringSplitOptions.RemoveEmptyEntries);

            // More than three groups is rejected; fewer is accepted, so a lone degree value also
            // parses as DMS with zero minutes and seconds.
            if (strs.Length > 3) { return new Tuple<bool, int, int, double, char>(false, 0, 0, 0.0, ' '); }

            if (strs.Length >= 1)
            {
                // The bound is exclusive, so a degree equal to degreeMax (e.g. 90 for latitude)
                // fails here.
                isOk = Int32.TryParse(strs[0], out deg) && System.Math.Abs(deg) < degreeMax;
            }

            if (isOk && strs.Length >= 2)
            {
                // Minutes must be whole numbers in DMS; a fractional minute fails here and falls
                // through to the DM parser in ParseAny.
                isOk = Int32.TryParse(strs[1], out min) && System.Math.Abs(min) < 60;
            }

            if (isOk && strs.Length >= 3)
            {
                isOk = Double.TryParse(strs[2], out sec) && System.Math.Abs(sec) < 60;
            }

            // "-0" loses its sign as an int, so the minutes and seconds carry it.
            if (isOk && deg == 0 && strs[0].StartsWith("-")) { min = -min; sec = -sec; }

            return new Tuple<bool, int, int, double, char>(isOk, deg, min, sec, c);
        }

        /// <summary>Parse a string into a degree-minute.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum value for degree.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <returns>Parsed result contents:<para><code>Item 1:</code> Success or failure</para><para><code>Item 2:</code> Degree</para><para><code>Item 3:</code> Minute</para><para><code>Item 4:</code> Direction flag character, typically NSEW if optional and if parsed, else null.</para></returns>
        public static Tuple<bool, int, double, char> ParseDm(string str, int degreeMax, IEnumerable<char> validDirectionFlags)
        {
            return ParseDm(str, degreeMax, validDirectionFlags, DmsDelimiters);
        }

        /// <summary>Parse a string into a degree-minute.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum absolute degree value.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <param name="delimiters">Field delimiters.</param>
        /// <returns>Parsed result contents:<para><code>Item 1:</code> Success or failure</para><para><code>Item 2:</code> Degree</para><para><code>Item 3:</code> Minute</para><para><code>Item 4:</code> Direction flag character, typically NSEW if optional and if parsed, else null.</para></returns>
        public static Tuple<bool, int, double, char> ParseDm(string str, int degreeMax, IEnumerable<char> validDirectionFlags, IEnumerable<char> delimiters)
        {
            if(String.IsNullOrWhiteSpace(str)) { return new Tuple<bool, int, double, char>(false, 0, 0.0, ' '); }

            bool isOk = false;
            int deg = 0;
            double min = 0.0;
            char c = default(char);

            str = str.Trim();

            char lastchar = str[str.Length - 1];
            if(!Char.IsDigit(lastchar))
            {
                if(validDirectionFlags.Contains(lastchar))
                {
                    c = lastchar;
                    str = str.TrimEnd(lastchar);
                }
            }

            // Parse within groups. Degree group is required, minute group is optional.
            var separators = delimiters.ToArray();
            var strs = str.Split(separators, StringSplitOptions.RemoveEmptyEntries);

            // More than two groups is rejected, so a third group is never silently ignored.
            if (strs.Length > 2) { return new Tuple<bool, int, double, char>(false, 0, 0.0, ' '); }

            if (strs.Length >= 1)
            {
                isOk = Int32.TryParse(strs[0], out deg) && System.Math.Abs(deg) < degreeMax;
            }

            if (isOk && strs.Length >= 2)
            {
                isOk = Double.TryParse(strs[1], out min) && System.Math.Abs(min) < 60;
            }

            if (isOk && deg == 0 && strs[0].StartsWith("-")) { min = -min; }

            return new Tuple<bool, int, double, char>(isOk, deg, min, c);
        }

        /// <summary>Parse a string into a decimal degree.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum absolute degree value.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <returns>Parsed result contents:<para><code>Item 1:</code> Success or failure</para><para><code>Item 2:</code> Degree</para></returns>
        public static Tuple<bool, double, char> ParseDd(string str, double degreeMax, IEnumerable<char> validDirectionFlags)
        {
            if (String.IsNullOrWhiteSpace(str)) { return new Tuple<bool, double, char>(false, 0.0, ' '); }

            double deg;
            char c = default(char);

            str = str.Trim();

            char lastchar = str[str.Length - 1];
            if (!Char.IsDigit(lastchar))
            {
                if (validDirectionFlags.Contains(lastchar))
                {
                    c = lastchar;
                    // The extra Trim removes space left between the number and the flag, e.g.
                    // "45.5 N".
                    str = str.TrimEnd(lastchar).Trim();
                }
            }

            // Parsing uses the current culture, so the decimal separator depends on the thread
            // locale.
            bool isOk = Double.TryParse(str, out deg) && System.Math.Abs(deg) < degreeMax;
            return new Tuple<bool, double, char>(isOk, deg, c);
        }

        /// <summary>Parse a string into a decimal degree, handles DMS, DM, Dd.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <param name="degreeMax">Maximum absolute degree value.</param>
        /// <param name="validDirectionFlags">List of direction flags (e.g. NSEW). Direction flag must occur after numbers.</param>
        /// <param name="delimiters">Field delimiters.</param>
        /// <returns>Decimal degrees</returns>
        public static double? ParseAny(string str, int degreeMax, IEnumerable<char> validDirectionFlags, IEnumerable<char> delimiters)
        {
            double? deg = null;
            char c = default(char); // Value returned by the parser

            // Move the ToArray up
            var p = validDirectionFlags as char[] ?? validDirectionFlags.ToArray();

            // Handles DMS 
            var result_dms = ParseDms(str, degreeMax, p, delimiters);
            if (result_dms.Item1)
            {
                deg = DmsToDouble(result_dms.Item2, result_dms.Item3, result_dms.Item4);
                c = result_dms.Item5;
            }
            else
            {
                // Handles DM 
                var result_dm = ParseDm(str, degreeMax, p, delimiters);
                if (result_dm.Item1)
                {
                    deg = DmToDouble(result_dm.Item2, result_dm.Item3);
                    c = result_dm.Item4;
                }
                else
                {
                    // Handles Dd (just a number)
                    var result_dd = ParseDd(str, degreeMax, p);
                    if (result_dd.Item1)
                    {
                        deg = result_dd.Item2;
                        c = result_dd.Item3;
                    }
                }
            }


            // Without a flag the parsed sign is kept; with one, the flag overrides any sign typed
            // in the numbers.
            if (deg.HasValue && c != default(char))
            {
                // Request numeric sign if present and return
                double sign = 1.0;

                // South, West indicated by negative value
                if ("SsWw".Contains(c))
                {
                    sign = -1.0;
                }

                deg = sign * System.Math.Abs(deg.Value);
            }

            return deg;
        }

        #endregion Parsing methods


    }
}
