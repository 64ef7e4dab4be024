/*
 * Declares a disposable description of one field: its name, its integer position, its CLR Type,
 * and integer width and precision.
 */
using System;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorFeatureFieldSchema : IDisposable
    {
        string Name { get; }

        int Index { get; }

        Type FieldType { get; }

        int Width { get; }

        int Precision { get; }
    }
}
