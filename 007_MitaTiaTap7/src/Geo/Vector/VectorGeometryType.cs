/*
 * Lists the geometry kinds a vector schema can report; None comes first, so it is the zero default
 * of the enum.
 */
namespace MitaTia.Tap7.Geo.Vector
{
    public enum VectorGeometryType
    {
        None,
        Point,
        LineString,
        Polygon,
        MultiPoint,
        MultiLineString,
        MultiPolygon
    }
}
