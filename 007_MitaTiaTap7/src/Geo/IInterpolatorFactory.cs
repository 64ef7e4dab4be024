/*
 * Maps interpolator resource names to well-known names and creates elevation interpolators by
 * well-known name, with a default well-known name.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface IInterpolatorFactory
    {
        IEnumerable<string> RasterElevationInterpolatorResourceNames { get; }

        string GetWellKnownRasterElevationInterpolatorName(string resourceName);
        IEnumerable<string> RasterElevationInterpolatorWellKnownNames { get; }

        string DefaultRasterElevationInterpolatorWellKnownName { get; }

        IRasterInterpolator<double, float> CreateRasterElevationInterpolator(string interpWellKnownName);
    }
}
