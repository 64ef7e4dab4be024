using OSGeo.OGR;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Provides convenience methods for creating OGR geometry objects.
    /// </summary>
    internal sealed class OgrGeometryHelper
    {
        #region public
        /// <summary>
        /// Creates OGR line geometry from a path.
        /// </summary>
        public static Geometry CreateLineGeometry(IWgs84ConstantAzimuthPath path)
        {
            path.ThrowIfNull();

            // The points are added in path order; a path with no coordinates gives an empty line
            // string.
            Geometry result = new Geometry(wkbGeometryType.wkbLineString);
            foreach (var coord in path.Path)
            {
                result.AddPoint_2D(coord.Point.X_deg, coord.Point.Y_deg);
            }
            return result;
        }
        /// <summary>
        /// Create an OGR line geometry from the WGS84 start and end points.
        /// </summary>
        public static Geometry CreateLineGeometry(IWgs84Point start, IWgs84Point end)
        {
            start.ThrowIfNull();
            end.ThrowIfNull();

            Geometry result = new Geometry(wkbGeometryType.wkbLineString);

            result.AddPoint_2D(start.X_deg, start.Y_deg);
            result.AddPoint_2D(end.X_deg, end.Y_deg);

            return result;
        }
        /// <summary>
        /// Create a polygon geometry from a box.
        /// </summary>
        public static Geometry CreatePolygonGeometry(IGeoBoundingBox box)
        {
            box.ThrowIfNull();
            
            Geometry result = new Geometry(wkbGeometryType.wkbPolygon);

            // An empty box gives an empty polygon, not a null.
            if (box.IsEmpty) return result;

            // The four corners are added clockwise from top-left, and the start point is repeated
            // to close the ring.
            Geometry ring = new Geometry(wkbGeometryType.wkbLinearRing);
            ring.AddPoint_2D(box.TopLeft.X_deg, box.TopLeft.Y_deg);
            ring.AddPoint_2D(box.BottomRight.X_deg, box.TopLeft.Y_deg);
            ring.AddPoint_2D(box.BottomRight.X_deg, box.BottomRight.Y_deg);
            ring.AddPoint_2D(box.TopLeft.X_deg, box.BottomRight.Y_deg);
            ring.AddPoint_2D(box.TopLeft.X_deg, box.TopLeft.Y_deg);
            result.AddGeometryDirectly(ring);
            return result;
        }
        #endregion
    }
}
