/*
 * Converts between signed decimal degrees and degree–minute or degree–minute–second forms;
 * formatting swaps the sign for a hemisphere letter and parsing takes the sign from the degrees
 * part.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public static class DecimalDegrees
    {
        public enum LatLonType
        {
            Longitude, Latitude
        }

        /// <summary>
        /// Example: -73.5 as Longitude with precision 2 gives W, then 73 whole degrees and 0.5 × 60
        /// = 30 minutes, so "73° 30' W".
        /// </summary>
        public static string d_To_Dm(double d, int precision, LatLonType formatType)
        {
            string s;

            string hemisphere = GetHemisphere(d, formatType);
            d = Math.Abs(d);

            double intDegrees = Math.Truncate(d);
            double minutes = Math.Round((d - intDegrees) * 60, precision);

            string paddingMin = "";

            // Pads minutes below ten to two digits, so 5.25 prints as 05.25.
            if (minutes < 10)
            {
                paddingMin = "0";
            }

            s = intDegrees + "° " + paddingMin + minutes + "' " + hemisphere;
            return s;
        }

        public static string d_To_DMs(double d, int precision, LatLonType formatType)
        {
            string s;

            string hemisphere = GetHemisphere(d, formatType);
            d = Math.Abs(d);

            double intDegrees = Math.Truncate(d);
            double intMinutes = Math.Truncate((d - intDegrees) * 60);

            // Seconds come from what is left after whole degrees and whole minutes: 45.5125 gives
            // 30 minutes (30.75 truncated) and (0.5125 − 0.5) × 3600 = 45 seconds.
            double seconds = Math.Round((d - intDegrees - intMinutes / 60) * 3600, precision);

            string paddingMin = "";
            string paddingSec = "";

            if (intMinutes < 10)
            {
                paddingMin = "0";
            }

            if (seconds < 10)
            {
                paddingSec = "0";
            }

            s = intDegrees + "° " + paddingMin + intMinutes + "' " + paddingSec + seconds + " " + hemisphere;

            return s;
        }

        public static double Dm_To_d(double D, double m, int precision)
        {
            double d;

            d = Math.Abs(D) + m / 60;

            if (D < 0)
            {
                d = -d;
            }

            d = Math.Round(d, precision);
            return d;
        }

        public static double DMs_To_d(double D, double M, double s, int precision)
        {
            double d;

            // The sign is taken from D only and reapplied after summing magnitudes, so -12, 30, 36
            // gives 12 + 0.5 + 0.01 = 12.51 and then -12.51.
            d = Math.Abs(D) + Math.Abs(M) / 60 + s / 3600;

            if (D < 0)
            {
                d = -d;
            }

            d = Math.Round(d, precision);
            return d;
        }

        /// <summary>
        /// A zero value is not above zero, so it formats as W or S.
        /// </summary>
        private static string GetHemisphere(double d, LatLonType formatType)
        {
            string hemisphere;

            if (formatType == LatLonType.Longitude)
            {
                hemisphere = (d > 0) ? "E" : "W";
            }
            else
            {
                hemisphere = (d > 0) ? "N" : "S";
            }

            return hemisphere;
        }
    }
}
