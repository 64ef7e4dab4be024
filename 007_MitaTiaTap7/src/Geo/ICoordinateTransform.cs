/*
 * Converts coordinates from FromSrs to ToSrs, one point or a list at a time.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface ICoordinateTransform
    {
        ISpatialReference FromSrs { get; }
        ISpatialReference ToSrs { get; }

        ICoordinate Transform(ICoordinate pt);
        IList<ICoordinate> Transform(IList<ICoordinate> pts);
    }
}
