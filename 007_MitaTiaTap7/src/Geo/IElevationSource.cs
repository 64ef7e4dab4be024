/*
 * An elevation raster read through a caller-supplied interpolator, with a ToMeters factor and
 * per-status lookup counts that ResetStatusCount clears.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IElevationSource : IGeoRasterSource<double>, IGeoRasterSourceDescriptor, System.IDisposable
    {
        double ToMeters { get; }
        double Lookup_m(IWgs84Point pt, IRasterInterpolator<double, float> interpolator);
        long GetStatusCount(RasterInterpolationStatus status);
        void ResetStatusCount();
    }
}
