/*
 * Declares a disposable layer that belongs to an IVectorSource, with a name, an integer index, a
 * schema, an extent and an enumerable of features. SetFeatureFilter takes a bounding box and
 * ClearFeatureFilter takes no arguments.
 */
using System;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorLayer : IDisposable
    {
        IVectorSource Source { get; }

        string Name { get; }

        int Index { get; }

        IVectorFeatureSchema Schema { get; }

        IGeoBoundingBox Extent { get; }

        void SetFeatureFilter(IGeoBoundingBox bounds);

        void ClearFeatureFilter();

        IVectorFeatureEnumerable Features { get; }
    }
}
