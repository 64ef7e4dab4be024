/*
 * A growable WGS84 rectangle: Add and Union take in points and other boxes, and the box answers
 * emptiness, containment, intersection, center, width, height, inflation and well-known text
 * polygon queries.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface IGeoBoundingBox : IEquatable<IGeoBoundingBox>
    {
        void Add(IWgs84Point pt);
        void Add(ICollection<IWgs84Point> pts);
        void Union(IGeoBoundingBox box);

        bool IsEmpty { get; }

        bool Contains(IWgs84Point pt);

        IWgs84Point TopLeft { get; }

        IWgs84Point BottomRight { get; }

        string ToWellKnownTextPolygon();

        bool Intersects(IGeoBoundingBox box);

        IWgs84Point Center_deg { get; }
        double Width_deg { get; }
        double Height_deg { get; }
        IGeoBoundingBox Inflate(double x_deg, double y_deg);
    }
}
