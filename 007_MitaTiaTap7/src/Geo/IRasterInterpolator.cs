/*
 * Interpolates a value at double pixel coordinates px, py from a point source, keeping the last
 * value and its status, which ResetState clears; Clone returns another interpolator of the same
 * type parameters.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IRasterInterpolator<T,TRaster> where T : struct,IConvertible where TRaster : struct, IConvertible
    {
        T Interpolate(IRasterInterpolationPointSource<TRaster> pointSource, double px, double py);
        IRasterInterpolator<T, TRaster> Clone();
        void ResetState();
        RasterInterpolationStatus Status { get; }
        T InterpolatedValue { get; }
    }
}
