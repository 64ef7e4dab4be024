/*
 * Raster descriptor that also exposes its no-data value and a test for it.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IGeoRasterSource<T> : IGeoRasterSourceDescriptor where T : struct, IConvertible
    {
        T NoData { get; }
        bool IsNoData(T value);
    }
}
