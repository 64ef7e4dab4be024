/*
 * A polygon built by adding WGS84 points one at a time or as a collection, with a point-in-polygon
 * test.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface IGeoPolygon
    {
        void Add(IWgs84Point pt);
        void Add(ICollection<IWgs84Point> pts);
        bool Contains(IWgs84Point pt);
        ICollection<IWgs84Point> Points { get; }
    }
}
