using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Provides raster interpolation functionality.
    /// </summary>
    public class InterpolatorFactory : IInterpolatorFactory
    {
        /// <summary>
        ///     Convert resource names to well-known names: key = resource name, value = well-known name.
        ///     The code from/to references use the well-known names.
        /// </summary>
        /// <returns>
        ///     A dictionary of all raster elevation interpolator resource names, and their corresponding well known name.
        ///     The well-known names are used by <see cref="CreateRasterElevationInterpolator"/> to create a new instance of a raster elevation interpolator.
        /// </returns>
        private static readonly Dictionary<String, String> RasterElevationInterpolatorResourceNameToWellKnownNameDict =
            new Dictionary<String, String>(StringComparer.OrdinalIgnoreCase)
        {
            { "RasterElevationInterpolatorClosestPoint", "Closest point" },
            { "RasterElevationInterpolatorFcc4Point", "FCC 4-point" }
        };

        /// <summary>
        ///     Gets all resource names for supported raster elevation interpolator implementations.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<String> RasterElevationInterpolatorResourceNames
        {
            // These keys are resource names. Map them with
            // GetWellKnownRasterElevationInterpolatorName before calling
            // CreateRasterElevationInterpolator.
            get => RasterElevationInterpolatorResourceNameToWellKnownNameDict.Keys;
        }

        /// <summary>
        ///     Gets the well-known name for the specified raster interpolator, from its resource name.
        /// </summary>
        /// <param name="resourceName">Name of the resource.</param>
        /// <returns></returns>
        public String GetWellKnownRasterElevationInterpolatorName(String resourceName)
        {
            resourceName.ThrowIfNull();

            // The lookup ignores case. An unknown name throws ArgumentException instead of
            // returning null.
            if (!RasterElevationInterpolatorResourceNameToWellKnownNameDict.ContainsKey(resourceName))
                throw new ArgumentException("Invalid resource name '" + resourceName + "'");

            return RasterElevationInterpolatorResourceNameToWellKnownNameDict[resourceName];
        }


        /// <summary>
        ///     Convert from well-known interpolator names to interpolator implementations: key = well-known name; value = interpolator source.
        /// </summary>
        private static readonly Dictionary<String, IRasterInterpolator<Double, Single>> RasterElevationInterpolatorDict =
            new Dictionary<String, IRasterInterpolator<Double, Single>>(StringComparer.OrdinalIgnoreCase)
            {
            { "Closest point", new ElevationClosestPointInterpolator() },
            { "FCC 4-point", new ElevationFccInterpolator() }
            };

        /// <summary>
        ///     Gets all well-known names for supported raster elevation interpolator implementations.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<String> RasterElevationInterpolatorWellKnownNames
        {
            get => RasterElevationInterpolatorDict.Keys;
        }

        /// <summary>
        /// This must match a key in RasterElevationInterpolatorDict, or
        /// CreateRasterElevationInterpolator throws for the default.
        /// </summary>
        private static readonly String DefaultRasterElevationInterpolatorNameStatic = "FCC 4-point";

        /// <summary>
        ///     The well-known name of the default raster interpolator to use.
        /// </summary>
        public String DefaultRasterElevationInterpolatorWellKnownName
        {
            get => DefaultRasterElevationInterpolatorNameStatic;
        }

        /// <summary>
        ///     Creates a new <see cref="IRasterInterpolator{TData, TRasterData}"/> instance of the 
        ///     specified interpolator implementation.
        /// </summary>
        /// <param name="interpWellKnownName">Well-known name of the interpolator.</param>
        /// <returns></returns>
        /// <exception cref="ArgumentException">Raised if string parameter is not supported.</exception>
        public IRasterInterpolator<Double, Single> CreateRasterElevationInterpolator(String interpWellKnownName)
        {
            interpWellKnownName.ThrowIfNull();

            if (!RasterElevationInterpolatorDict.ContainsKey(interpWellKnownName))
                throw new ArgumentException($"Interpolator '{interpWellKnownName}' not supported");

            // The static entries are prototypes shared by every factory. Each caller gets its own
            // clone, never the shared object.
            var instance = RasterElevationInterpolatorDict[interpWellKnownName].Clone();
            return instance;
        }
    }
}
