namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Surface feature database fields.
    /// </summary>
    public sealed class SurfaceFeatureFields
    {
        /// <summary>
        /// Centroid (latitude) of the surface feature.
        /// </summary>
        public const string Centroid_Wgs84Lat = "T7SF_LAT";

        /// <summary>
        /// Centroid (longitude) of the surface feature.
        /// </summary>
        public const string Centroid_Wgs84Lon = "T7SF_LON";

        /// <summary>
        /// Height of the surface feature.
        /// </summary>
        public const string Height_Meters = "T7SF_HGTM";

        /// <summary>
        /// Radius of the surface feature.
        /// </summary>
        public const string Radius_Meters = "T7SF_RADM";

        /// <summary>
        /// Type (enumeration) of the surface feature.
        /// </summary>
        public const string Type_Enum = "T7SF_TYPE";

        /// <summary>
        /// User-defined textual description of the surface feature.
        /// </summary>
        public const string Description = "T7SF_DESC";
    }
}
