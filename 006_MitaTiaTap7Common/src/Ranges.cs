using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Common {
    /// <summary>
    /// Valid ranges of geographic and projected coordinates and of elevations.
    /// </summary>
    public static class Ranges {
        /// <summary>Latitude in degrees; the poles are excluded.</summary>
        public static readonly NumericRange<double> Latitude_deg = new NumericRange<double>(-90.0, false, 90.0, false);
        /// <summary>Longitude in degrees; +/-180 are excluded.</summary>
        public static readonly NumericRange<double> Longitude_deg = new NumericRange<double>(-180.0, false, 180.0, false);
        /// <summary>Elevation above mean sea level in metres, from below the Dead Sea shore to above Everest; -9999 (no data) falls outside.</summary>
        public static readonly NumericRange<double> Elevation_m = new NumericRange<double>(-500.0, true, 9000.0, true);
        /// <summary>Projected easting in metres, within one earth circumference either way (false eastings included).</summary>
        public static readonly NumericRange<double> XProjected_m = new NumericRange<double>(-Constants.EarthEquitorialCircumference_m, true, Constants.EarthEquitorialCircumference_m, true);
        /// <summary>Projected northing in metres, within one earth circumference either way (false northings included).</summary>
        public static readonly NumericRange<double> YProjected_m = new NumericRange<double>(-Constants.EarthEquitorialCircumference_m, true, Constants.EarthEquitorialCircumference_m, true);
    }
}
