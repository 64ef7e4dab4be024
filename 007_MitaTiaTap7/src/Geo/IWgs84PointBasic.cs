/*
 * Settable coordinates in several forms (X, Y, Z, and longitude and latitude in degrees and
 * radians), elevation and obstruction height, plus a read-only ElevationPlusObstruction_m.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IWgs84PointBasic : IEquatable<IWgs84PointBasic>
    {
        double X_deg { get; set; }
        double Y_deg { get; set; }
        double Z_m { get; set; }
        double Longitude_deg { get; set; }
        double Latitude_deg { get; set; }
        double Longitude_rad { get; set; }
        double Latitude_rad { get; set; }
        double Elevation_m { get; set; }
        double ObstructionHeight_m { get; set; }
        double ElevationPlusObstruction_m { get; }
    }
}
