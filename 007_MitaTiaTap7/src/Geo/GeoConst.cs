using System;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Geo constants.
    /// </summary>
    public static class GeoConst
    {
        /// <summary> Radians in 90 degrees, in radians. </summary>
        public const Double Rad90 = 1.57079632679489661923;     // Mathesis
        /// <summary> Radians in 180 degrees, in radians. </summary>
        public const Double Rad180 = System.Math.PI;            // Mathesis 3.141592653589793
        /// <summary> Radians in 360 degrees, in radians. </summary>
        public const Double Rad360 = Rad180 + Rad180;           // Mathesis 6.283185307179586

        /// <summary> Maximum latitude in radians. </summary>
        public const double RadMaxLatitude = Rad90;
        /// <summary> Maximum longitude in radians. </summary>
        public const double RadMaxLongitude = Rad180;
        /// <summary> Maximum latitude in degrees. </summary>
        public const double DegMaxLatitude = 90.0;
        /// <summary> Maximum longitude in degrees. </summary>
        public const double DegMaxLongitude = 180.0;

        /// <summary> Default latitude range in radians. </summary>
        public static readonly NumericRange<double> RadLatitudeRange = 
            new NumericRange<double>(-RadMaxLatitude, false, RadMaxLatitude, false);
        /// <summary> Default longitude range in radians.</summary>
        public static readonly NumericRange<double> RadLongitudeRange = 
            new NumericRange<double>(-RadMaxLongitude, false, RadMaxLongitude, false);
        /// <summary> Default latitude range in degrees. </summary>
        public static readonly NumericRange<double> DegLatitudeRange = 
            MitaTia.Tap7.Common.Ranges.Latitude_deg;
        /// <summary> Default longitude range in degrees. </summary>
        public static readonly NumericRange<double> DegLongitudeRange = 
            MitaTia.Tap7.Common.Ranges.Longitude_deg;

        /// <summary> Default value, in meters, for no Digital or Surface Elevation data. </summary>
        public const double NoDataElevation = -9999.0;     // TAP7-359
    }
}
