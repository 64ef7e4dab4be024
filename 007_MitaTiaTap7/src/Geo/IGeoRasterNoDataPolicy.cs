/*
 * Chooses the value to return when a raster value at a point is no data, and keeps a count that
 * ResetCount clears.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IGeoRasterNoDataPolicy<T> where T : struct ,IConvertible
    {
       
        T ValueForNoData(T value, IWgs84Point pt, IGeoRasterSource<T> source);
        int Count { get; }
        void ResetCount();
    }
}
