using System;
using MitaTia.Tap7.Common.Utility.Extensions;
using NLog;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// <para>Compute geo distances at WGS84 latitude.
    /// </para>
    /// </summary>
    public  class Tap7GeoCalc : ITapGeoCalc
    {
        private const double _aWgs84           = 6378137.0;
        private const double _bWgs84           = 6356752.31424518;
        private const double _1overfWgs84      = 298.257223563;
        private const double _fWgs84           = 0.0033528106647473664;

        /// <summary>
        /// First eccentricity squared, e^2 = f(2 - f); used in the prime vertical radius below.
        /// </summary>
        private const double _esquared         = 0.006694379990141089;

        /// <summary>
        /// It is a simplified solution
        /// of an ellipse which makes assumptions and grows invalid above about 80 degrees
        /// </summary>
        public double CalcMetersPerDegLatitude(double latitude_deg)
        {
            

            double latRadians = latitude_deg.DegToRad();
            // Same series as the Tap6 version but already in meters; at 45 degrees cos(90) is 0
            // and cos(180) is -1, giving about 111131.78 m.
            double mpd = 111132.954 - 559.822 * Math.Cos(2.0 * latRadians) +
                  1.175 * Math.Cos(4.0 * latRadians); // m per deg

            return mpd; 

        }

        /// <summary>
        /// It is a simplified solution
        /// of an ellipse which makes assumptions and grows invalid above about 80 degrees
        /// </summary>
        public double CalcMetersPerDegLongitude(double latitude_deg)
        {
            

            // Only sin(lat)^2 is used, so the sign of the latitude does not matter.
            double theta = Math.Sin(latitude_deg.DegToRad());
            double denom = 180.0 * Math.Sqrt(1.0 - _esquared * theta * theta);
            // 1 - e^2 sin^2 stays positive for any latitude, so this guard never triggers in
            // practice.
            if (denom == 0.0) return 0.0;

            // (pi/180) * N * cos(lat) with N = a / sqrt(1 - e^2 sin^2); at the equator about
            // 111319.49 m.
            double mpd = (_aWgs84 * Math.PI * Math.Cos(latitude_deg.DegToRad())) / denom;

            return mpd;
        }
    }
}
