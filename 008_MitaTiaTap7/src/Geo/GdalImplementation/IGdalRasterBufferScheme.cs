using System;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// How a GdalRasterFile reads its band: the scheme serves the pixel values of one dataset.
    /// </summary>
    /// <typeparam name="TRaster">The data storage type</typeparam>
    internal interface IGdalRasterBufferScheme<TRaster> : IRasterInterpolationPointSource<TRaster> where TRaster : struct, IConvertible
    {
    }
}
