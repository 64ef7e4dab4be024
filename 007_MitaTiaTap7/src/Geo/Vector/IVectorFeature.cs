/*
 * Declares a disposable vector feature that exposes its field schema, its fields as a list, and a
 * lookup of one field by name string.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorFeature : IDisposable
    {
        IVectorFeatureSchema FieldSchema { get; }

        IList<IVectorFeatureField> Fields { get; }

        IVectorFeatureField GetField(string fieldName);
    }
}
