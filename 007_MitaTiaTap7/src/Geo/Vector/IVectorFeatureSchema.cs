/*
 * Declares a disposable schema that points back to its IVectorLayer. It names the schema, lists
 * the field definitions, and exposes a NameToIndex dictionary from field name to integer index,
 * along with a VectorGeometryType.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorFeatureSchema : IDisposable
    {
        IVectorLayer Layer { get; }

        string Name { get; }

        IList<IVectorFeatureFieldSchema> FieldDefinitions { get; }

        /// <summary>
        /// NameToIndex gives a second route to a field's position next to the Index held by each
        /// IVectorFeatureFieldSchema.
        /// </summary>
        IDictionary<string, int> NameToIndex { get; }

        VectorGeometryType GeometryType { get; }        
    }
}
