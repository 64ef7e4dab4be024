/*
 * Maps each handled shapefile geometry kind to its OGR geometry type: Point to wkbPoint, Line to
 * wkbLineString and Polygon to wkbPolygon.
 */
using System;
using OSGeo.OGR;
using OSGeo.OSR;

namespace MitaTia.Tap7.Geo.Shapefile
{
    internal static class ShapefileGeometryExtensions
    {

        public static wkbGeometryType ToOgrGeometryType(this ShapefileGeometry geom)
        {
            switch (geom)
            {
                case ShapefileGeometry.Point:
                    return wkbGeometryType.wkbPoint;
                case ShapefileGeometry.Line:
                    return wkbGeometryType.wkbLineString;
                case ShapefileGeometry.Polygon:
                    return wkbGeometryType.wkbPolygon;
                // Any other value, such as an integer cast to the enum, raises ArgumentException
                // instead of yielding a default type.
                default:
                    throw new ArgumentException("Unknown shapefile geometry");
            }
        }
    }
}
