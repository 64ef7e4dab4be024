/*
 * Declares the terrain settings of a study: a lookup flag, the elevation sampling step, an
 * elevation source, an interpolator over double and float, and a no-data policy.
 */
#region using
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface ITopographicParameters
    {
        bool LookupTopoData { get; }

        double ElevationSamplingStep_m { get; }

        IElevationSource ElevationSource { get; }

        IRasterInterpolator<double, float> ElevationInterpolator { get; }

        IGeoRasterNoDataPolicy<double> NoDataPolicy { get; }
    }
}
