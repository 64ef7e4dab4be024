/*
 * Translates GDAL's OGR geometry type codes into the application's own VectorGeometryType values.
 */
using OSGeo.OGR;

namespace MitaTia.Tap7.Geo.Vector
{
    internal static class VectorGeometryTypeExtensions
    {
        public static VectorGeometryType ToTap7(this wkbGeometryType gdalGeometryType)
        {
            VectorGeometryType vgt = VectorGeometryType.None;

            // Only six simple types are mapped. Any other value, such as wkbUnknown,
            // wkbGeometryCollection or a 25D variant like wkbPoint25D, leaves vgt at None, so
            // callers should read None as unsupported.
            switch(gdalGeometryType)
            {
                case wkbGeometryType.wkbPoint:
                    vgt = VectorGeometryType.Point;
                    break;
                
                case wkbGeometryType.wkbLineString:
                    vgt = VectorGeometryType.LineString;
                    break;
                
                case wkbGeometryType.wkbPolygon:
                    vgt = VectorGeometryType.Polygon;
                    break;
                
                case wkbGeometryType.wkbMultiPoint:
                    vgt = VectorGeometryType.MultiPoint;
                    break;
                
                case wkbGeometryType.wkbMultiLineString:
                    vgt = VectorGeometryType.MultiLineString;
                    break;

                case wkbGeometryType.wkbMultiPolygon:
                    vgt = VectorGeometryType.MultiPolygon;
                    break;
            }

            return vgt;
        }
    }
}
