using System;
using System.Linq;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Latitude calculation and conversion methods.</summary>
    /// <remarks><para>Latitude is measured from -90 (at the South geographic pole) to 90 (the North geographic pole), with the equator at 0.</para>
    /// <para>Arc-minute (arcminute) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one degree.</para>
    /// <para>Arc-second (arcsecond) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one arcminute.</para></remarks>
    public sealed class Latitude
    {
        #region Static members

        public static char[] Directions = new char[] { 'N', 'S', 'n', 's' };
        public static char[] DirectionsUpper = new char[] { 'N', 'S' };

        #endregion static members

        #region Format strings

        public static int SignificantDigits { get { return 6; } } // Decimal digits in fraction for LatDd
        public static int SecondsSignificantDigits { get { return 2; } } // Decimal digits in fraction for LatDms
        public static int MinutesSignificantDigits { get { return 4; } } // Decimal digits in fraction for LatDm

        public static string DmsFormat { get; private set; }
        public static string DmFormat { get; private set; }
        public static string DdFormat { get; private set; }

        public static string DdFixedPointFormat { get; private set; }
        public static string MinFixedPointFormat { get; private set; }
        public static string SecFixedPointFormat { get; private set; }

        static Latitude()
        {
            DdFixedPointFormat = "0." + new String('#', SignificantDigits);
            MinFixedPointFormat = "0." + new String('#', MinutesSignificantDigits);
            SecFixedPointFormat = "0." + new String('#', SecondsSignificantDigits);
            DmsFormat = String.Format("{{0}} {{1}} {{2:{0}}}", SecFixedPointFormat);
            DmFormat = String.Format("{{0}} {{1:{0}}}", MinFixedPointFormat);
            DdFormat = String.Format("{{0:{0}}}", DdFixedPointFormat);
        }

        #endregion Format strings

        #region Formatting methods

        /// <summary>Format decimal degree latitude angle in a format specific to latitude.</summary>
        /// <param name="lat">Latitude</param>
        /// <param name="angleFormat">Angle format enum.</param>
        /// <param name="formatProvider">Locale-specific provider.</param>
        /// <returns>Formatted latitude, empty string if input latitude is null.</returns>
        /// <remarks>Note that truncated values are NOT rounded up, e.g. 35 59 59.99 will be formatted as 35 59 59.99, NOT 36 00 00.</remarks>
        public static string Format(double? lat, AngleFormat angleFormat, IFormatProvider formatProvider)
        {
            // A missing latitude formats as an empty string rather than failing.
            if(!lat.HasValue) { return String.Empty; }

            string s;
            if (angleFormat == AngleFormat.DegMinSec)
            {
                s = Angle.FormatDegToDms(lat.Value, formatProvider);
            }
            else if (angleFormat == AngleFormat.DegMin)
            {
                s = Angle.FormatDegToDm(lat.Value, formatProvider);
            }
            else
            {
                // The decimal-degree branch keeps the sign; the DMS and DM branches carry it on
                // the degree part, or as a leading minus when that part is zero.
                s = lat.Value.ToString(DdFixedPointFormat, formatProvider);
            }

            return s;
        }

        /// <summary>Parse a string into a latitude.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <returns>Latitude or null</returns>
        public static double? ParseAny(string str)
        {
            // The maximum from the range is cast to int and used as an exclusive bound, so 90
            // itself is rejected.
            var lat = Angle.ParseAny(str, (int)Ranges.Latitude_deg.Max, Directions, Angle.DmsDelimiters);
            return lat;
        }

        /// <summary>Convert decimal degree latitude angle to latitude-specific degree-minute-second.</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <returns>Latitude angle converted to a latitude-specific degree-minute-second.</returns>
        public static Tuple<int, int, double, char> DdToDms(double angDeg)
        {
            var dms = Angle.DdToDms(angDeg);
            char latdir = DirectionsUpper[0];
            // The flag comes from the original sign while the degrees are made positive, so the
            // sign survives even where the degree part is zero.
            if (angDeg < 0.0) { latdir = DirectionsUpper[1]; }
            return new Tuple<int, int, double, char>(System.Math.Abs(dms.Item1), dms.Item2, dms.Item3, latdir);
        }

        /// <summary>Convert decimal degree latitude angle to latitude-specific degree-minute.</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <returns>Latitude angle converted to a latitude-specific degree-minute.</returns>
        public static Tuple<int, double, char> DdToDm(double angDeg)
        {
            var dm = Angle.DdToDm(angDeg);
            char latdir = DirectionsUpper[0];
            if (angDeg < 0.0) { latdir = DirectionsUpper[1]; }
            return new Tuple<int, double, char>(System.Math.Abs(dm.Item1), dm.Item2, latdir);
        }
        
        #endregion Formatting methods

        #region Parsing methods

        /// <summary>Parse latitude from a string and return decimal degree latitude.</summary>
        /// <param name="angDeg">angular location as DD, DM, or DMS</param>
        /// <returns>True if angular location successfully parsed, else false, and in degrees.</returns>
        public static Tuple<bool, double> Parse(string angDeg)
        {
            // The bound of 90 is exclusive, so the poles fail all three parsers and reach the
            // final culture-based TryParse.
            var resultDms = Angle.ParseDms(angDeg, 90, Directions);
            if (resultDms.Item1)
            {
                double val = Angle.DmsToDouble(resultDms.Item2, resultDms.Item3, resultDms.Item4);
                if (resultDms.Item5 != default(char))
                {
                    // An explicit flag replaces any numeric sign; N keeps the value positive.
                    val = GetSignForDirection(resultDms.Item5) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }

            var resultDm = Angle.ParseDm(angDeg, 90, Directions);
            if (resultDm.Item1)
            {
                double val = Angle.DmToDouble(resultDm.Item2, resultDm.Item3);
                if (resultDm.Item4 != default(char))
                {
                    val = GetSignForDirection(resultDm.Item4) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }

            var resultDd = Angle.ParseDd(angDeg, 90, Directions);
            if (resultDd.Item1)
            {
                double val = resultDd.Item2;
                if (resultDd.Item3 != default(char))
                {
                    val = GetSignForDirection(resultDd.Item3) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }
            
            double lat;
            // Last resort for values the flag-aware parsers reject, such as exactly 90;
            // numbers beyond 90 in magnitude are rejected here.
            bool isOk = Double.TryParse(angDeg, out lat);
            isOk = isOk && System.Math.Abs(lat) <= 90.0;
            return new Tuple<bool, double>(isOk, lat);
        }

        #endregion Parsing methods

        #region Helper methods
        /// <summary>A degree/minute/second value will have the appropriate sign if a direction flag is used:
        /// North (or east) gives a plus sign (+) while south (or west) gives a minus sign (-). 
        /// https://en.wikipedia.org/wiki/Geographic_coordinate_system Negative latitude values correspond to southern latitudes.
        /// Here, we are defining positive latitude as North, equator to pole, the upper hemisphere.  
        /// Group 1: NSEWP</summary>
        /// <param name="dir">NSEWP</param>
        /// <returns>-1 or 1 depending on direction and ISO/TS 19111:2007 geographic coordinate system requirements.</returns>
        public static double GetSignForDirection(char dir)
        {
            // Only S or s is negative; every other character, including E and W, gives +1.
            double sign = ((new char[] {'S', 's'}).Contains(dir) ? -1.0 : 1);
            return sign;
        }

        #endregion helper methods
    }
}
