using System;

namespace MitaTia.Tap7.Geo.Shapefile
{
    /// <summary>
    /// Type of Geometry for shapefiles
    /// </summary>
    /// <remarks>see OgcWkbGeometryType</remarks>
    public enum ShapefileGeometry
    {
        /// <summary>
        /// Values are written into shapefiles, so they must not be renumbered.
        /// </summary>
        Point = 1,
        Line = 2,
        Polygon = 3
    }
}
