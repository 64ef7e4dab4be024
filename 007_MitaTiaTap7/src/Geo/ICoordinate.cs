/*
 * A settable X and Y pair tied to its spatial reference, with a typed Clone alongside ICloneable's
 * object-returning Clone.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface ICoordinate : ICloneable
    {
        double X { get; set; }
        double Y { get; set; }

        ISpatialReference Srs { get; }
        ICoordinate Clone();
        bool Equals(ICoordinate c);

    }
}
