/*
 * Holds the terrain settings of a study: the elevation sampling step, the elevation source, its
 * interpolator and its no-data policy. LookupTopoData comes from whether a source was given, so
 * passing a null source turns elevation lookups off.
 */
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Terrain settings for a study: elevations are looked up whenever a source is given.
    /// </summary>
    public class TopographicParameters : ITopographicParameters
    {
        public TopographicParameters(double elevationSamplingStep_m,
                                     IElevationMultiSource elevationSource,
                                     IRasterInterpolator<double, float> elevationInterpolator,
                                     IGeoRasterNoDataPolicy<double> noDataPolicy)
        {
            // The step is not checked here; StudyJobParameters.ValidateJob rejects a step of 0 or
            // less.
            ElevationSamplingStep_m = elevationSamplingStep_m;
            // The constructor takes a multi-source, but the property exposes it only as an
            // IElevationSource.
            ElevationSource = elevationSource;
            ElevationInterpolator = elevationInterpolator;
            NoDataPolicy = noDataPolicy;
        }

        public bool LookupTopoData
        {
            get { return ElevationSource != null; }
        }

        public double ElevationSamplingStep_m { get; private set; }

        public IElevationSource ElevationSource { get; private set; }

        public IRasterInterpolator<double, float> ElevationInterpolator { get; private set; }

        public IGeoRasterNoDataPolicy<double> NoDataPolicy { get; private set; }
    }
}
