using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.Vector
{
    /// <summary>
    /// The features of a vector layer, read in turn under the layer's current feature filter.
    /// </summary>
    public interface IVectorFeatureEnumerable : IEnumerable<IVectorFeature>
    {
    }
}
