using System;
using System.Linq;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Longitude calculation and unit conversion methods.</summary>
    /// <remarks><para>Longitude is also measured at the geographic pole, but goes from -180 (at the International Date Line, halfway around the world from the Greenwich Prime Meridian - 
    /// or 0 - line, roughly the same place as the International Date Line) to 180, with 0 at the site of the Royal Greenwich Observatory outside of London.</para>
    /// <para>Arc-minute (arcminute) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one degree.</para>
    /// <para>Arc-second (arcsecond) is a unit of angular measurement equal to one-sixtieth (1⁄60) of one arcminute.</para></remarks>
    public sealed class Longitude
    {
        #region Static members

        public static char[] Directions = new char[] { 'E', 'W', 'e', 'w' };
        public static char[] DirectionsUpper = new char[] { 'E', 'W' };

        #endregion static members

        #region Format strings

        public static int SignificantDigits { get { return 6; } } // Decimal digits in fraction for LonDd
        public static int SecondsSignificantDigits { get { return 2; } } // Decimal digits in fraction for LonDms
        public static int MinutesSignificantDigits { get { return 4; } } // Decimal digits in fraction for LonDm

        public static string DmsFormat { get; private set; }
        public static string DmFormat { get; private set; }
        public static string DdFormat { get; private set; }

        public static string DdFixedPointFormat { get; private set; }
        public static string MinFixedPointFormat { get; private set; }
        public static string SecFixedPointFormat { get; private set; }

        static Longitude()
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

        /// <summary>Format decimal degree longitude angle in a format specific to longitude.</summary>
        /// <param name="lon">Longitude</param>
        /// <param name="angleFormat">Angle format enum.</param>
        /// <param name="formatProvider">Locale-specific provider.</param>
        /// <returns>Formatted longitude, empty string if input longitude is null.</returns>
        public static string Format(double? lon, AngleFormat angleFormat, IFormatProvider formatProvider)
        {
            if(!lon.HasValue) { return String.Empty; }

            string s;
            if (angleFormat == AngleFormat.DegMinSec)
            {
                s = Angle.FormatDegToDms(lon.Value, formatProvider);
            }
            else if (angleFormat == AngleFormat.DegMin)
            {
                s = Angle.FormatDegToDm(lon.Value, formatProvider);
            }
            else
            {
                s = lon.Value.ToString(DdFixedPointFormat, formatProvider);
            }

            return s;
        }

        /// <summary>Parse a string into a longitude.</summary>
        /// <param name="str">String to be parsed.</param>
        /// <returns>Longitude or null</returns>
        public static double? ParseAny(string str)
        {
            // The longitude maximum is cast to int and used as an exclusive bound, so 180 itself
            // is rejected.
            var lon = Angle.ParseAny(str, (int)Ranges.Longitude_deg.Max, Directions, Angle.DmsDelimiters);
            return lon;
        }

        /// <summary>Convert decimal degree longitude angle to longitude-specific degree-minute-second.</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <returns>Longitude angle converted to a longitude-specific degree-minute-second.</returns>
        public static Tuple<int, int, double, char> DdToDms(double angDeg)
        {
            var dms = Angle.DdToDms(angDeg);
            char lonDir = DirectionsUpper[0];
            // West is chosen from the original sign, so -0.5 reports 0 degrees 30 minutes W.
            if (angDeg < 0.0) { lonDir = DirectionsUpper[1]; }
            return new Tuple<int, int, double, char>(System.Math.Abs(dms.Item1), dms.Item2, dms.Item3, lonDir);
        }

        /// <summary>Convert decimal degree longitude angle to longitude-specific degree-minute.</summary>
        /// <param name="angDeg">Angle in decimal degrees.</param>
        /// <returns>Longitude angle converted to a longitude-specific degree-minute.</returns>
        public static Tuple<int, double, char> DdToDm(double angDeg)
        {
            var dm = Angle.DdToDm(angDeg);
            char lonDir = DirectionsUpper[0];
            if (angDeg < 0.0) { lonDir = DirectionsUpper[1]; }
            return new Tuple<int, double, char>(System.Math.Abs(dm.Item1), dm.Item2, lonDir);
        }
        
        #endregion Formatting methods

        #region Parsing methods

        /// <summary>Parse longitude data from a string and return decimal degree longitude.</summary>
        /// <param name="angDeg">angular location as DD, DM, or DMS</param>
        /// <returns>True if Longitude successfully parsed, else false, and in degrees.</returns>
        public static Tuple<bool, double> Parse(string angDeg)
        {
            // The bound of 180 is exclusive, so ±180 is handled only by the final TryParse without
            // any flag handling.
            var resultDms = Angle.ParseDms(angDeg, 180, Directions);
            if (resultDms.Item1)
            {
                double val = Angle.DmsToDouble(resultDms.Item2, resultDms.Item3, resultDms.Item4);
                if (resultDms.Item5 != default(char))
                {
                    val = GetSignForDirection(resultDms.Item5) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }

            var resultDm = Angle.ParseDm(angDeg, 180, Directions);
            if (resultDm.Item1)
            {
                double val = Angle.DmToDouble(resultDm.Item2, resultDm.Item3);
                if (resultDm.Item4 != default(char))
                {
                    val = GetSignForDirection(resultDm.Item4) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }

            var resultDd = Angle.ParseDd(angDeg, 180, Directions);
            if (resultDd.Item1)
            {
                double val = resultDd.Item2;
                if (resultDd.Item3 != default(char))
                {
                    val = GetSignForDirection(resultDd.Item3) * System.Math.Abs(val);
                }

                return new Tuple<bool, double>(true, val);
            }
            
            double lon;
            // Accepts any plain number the current culture parses, within ±180 degrees.
            bool isOk = Double.TryParse(angDeg, out lon) && System.Math.Abs(lon) <= 180.0;
            return new Tuple<bool, double>(isOk, lon);
        }

        #endregion Parsing methods

        #region Helper methods
        /// <summary>A degree/minute/second value will have the appropriate sign if a direction flag is used:
        /// East (or north) gives a plus sign (+) while west (or south) gives a minus sign (-). 
        /// https://en.wikipedia.org/wiki/Geographic_coordinate_system Positive longitude to the east and negative longitude to the west.
        /// Group 1: NSEWP</summary>
        /// <param name="dir">NSEWP</param>
        /// <returns>-1 or 1 depending on direction and ISO/TS 19111:2007 geographic coordinate system requirements.</returns>
        public static double GetSignForDirection(char dir)
        {
            // Only W or w is negative; N and S both give +1 here.
            double sign = ((new char[] {'W', 'w'}).Contains(dir) ? -1.0 : 1);
            return sign;
        }

        #endregion helper methods
    }
}
