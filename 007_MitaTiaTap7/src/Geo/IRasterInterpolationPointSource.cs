/*
 * Raster pixel access for interpolators: PointValue writes the value at pixel px, py offset by dx,
 * dy into point and returns a bool flag.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IRasterInterpolationPointSource<T> where T : struct, IConvertible
    {
        bool PointValue(int px, int py, int dx, int dy, ref T point);
        T NoDataValue { get; }
        double PixelWidth { get; }
        double PixelHeight { get; }
    }
}
