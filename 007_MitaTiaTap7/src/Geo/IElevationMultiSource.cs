/*
 * Combines several elevation sources into one: Initialize takes the list, and Lookup_m also
 * reports through its out parameter which source supplied the value.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface IElevationMultiSource : IElevationSource, IGeoRasterSource<double>, IGeoRasterSourceDescriptor, System.IDisposable
    {
        void Initialize(IEnumerable<IElevationSource> sourceList);
        double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator, out IElevationSource pointSource);
        bool IsEmpty { get; }
    }
}
