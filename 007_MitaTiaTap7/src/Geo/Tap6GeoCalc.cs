using System;
using MitaTia.Tap7.Common.Utility.Extensions;
using NLog;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// <para>Transcription of Tap6 or MmPlus source code. There are many transcriptions,
    /// they all must be updated when changing or re-basing.
    /// </para>
    /// </summary>
    public  class Tap6GeoCalc : ITapGeoCalc
    {
        // Return the number of meters per degree of latitude
        // at the given latitude
        public double CalcMetersPerDegLatitude(double latitude_deg)
        {
            
            double latRadians = latitude_deg.DegToRad();
            // Series in km; at 0 degrees it gives about 111.13209 - 0.56605 + 0.0012 = 110.5672
            // km.
            double mpd = 111.13209 - 0.56605 * Math.Cos(2.0 * latRadians) +
                  0.0012 * Math.Cos(4.0 * latRadians); // km per deg

            // Convert to meters to match the interface, which returns meters per degree.
            double rv = mpd * 1000.0;

            return rv;

        }

        // Return the number of meters per degree of longitude
        // at the given latitude
        public double CalcMetersPerDegLongitude(double latitude_deg)
        {
            double latRadians = latitude_deg.DegToRad();
            // At the equator this gives 111.41513 - 0.09455 + 0.00012 = 111.3207 km.
            double mpd = 111.41513 * Math.Cos(latRadians) - 0.09455 * Math.Cos(3.0 * latRadians) +
                  0.00012 * Math.Cos(5.0 * latRadians); // km per deg

            double rv =  mpd * 1000.0;

            return rv;
        }
    }
}
