using System;
using System.Globalization;
using System.Text.RegularExpressions;

using NLog;

namespace MitaTia.Tap7.Common.Utility
{
    /// <summary>
    /// Converts text read from files (e.g. INI values) into numbers. Text that does not convert
    /// is logged with the caller's tag and gives the caller's error value.
    /// </summary>
    public static class TextConverter
    {
        // A leading number, then optional units text, e.g. "70 m", "1.5km", "-3e2".
        private static readonly Regex NumberWithUnits = new Regex(@"^\s*([-+]?(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?)\s*(.*?)\s*$");

        public static double Convert(string s, double errorValue, string errorTag)
        {
            double d;
            if (s != null && Double.TryParse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) { return d; }
            return Fail(s, errorValue, errorTag);
        }

        public static int Convert(string s, int errorValue, string errorTag)
        {
            int i;
            if (s != null && Int32.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) { return i; }
            return Fail(s, errorValue, errorTag);
        }

        /// <summary>Accepts true/false in any case, or an integer where non-zero is true.</summary>
        public static bool Convert(string s, bool errorValue, string errorTag)
        {
            bool b;
            int i;
            if (s != null && Boolean.TryParse(s.Trim(), out b)) { return b; }
            if (s != null && Int32.TryParse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) { return i != 0; }
            return Fail(s, errorValue, errorTag);
        }

        /// <summary>Converts a number followed by optional units text, e.g. "100 ft".</summary>
        /// <param name="s">Text to convert.</param>
        /// <param name="units">The trimmed text after the number; empty when there is none or on error.</param>
        /// <param name="errorValue">Value returned when no number leads the text.</param>
        /// <param name="errorTag">Used in the log message.</param>
        public static double ConvertWithUnits(string s, out string units, double errorValue, string errorTag)
        {
            units = string.Empty;
            var m = (s == null) ? null : NumberWithUnits.Match(s);
            double d;
            if (m != null && m.Success && Double.TryParse(m.Groups[1].Value, NumberStyles.Float, CultureInfo.InvariantCulture, out d))
            {
                units = m.Groups[2].Value;
                return d;
            }
            return Fail(s, errorValue, errorTag);
        }

        private static T Fail<T>(string s, T errorValue, string errorTag)
        {
            LogManager.GetCurrentClassLogger().Warn("{0}: cannot convert '{1}', using {2}", errorTag, s, errorValue);
            return errorValue;
        }
    }
}
