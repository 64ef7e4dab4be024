/*
 * Declares one field of a feature by its integer Index; GetValue<T> takes a caller-supplied
 * errorValue of the same type T as its result.
 */
using System;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorFeatureField
    {
        int Index { get; }

        T GetValue<T>(T errorValue);
    }
}
