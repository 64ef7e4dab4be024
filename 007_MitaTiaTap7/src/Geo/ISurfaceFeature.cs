/*
 * Describes a disposable surface feature by centroid, height, radius, type and description.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public enum SurfaceFeatureType
    {
        /// <summary>
        /// Numbering starts at 1, so the zero default value matches no named member.
        /// </summary>
        KnifeEdgeObstruction = 1,
        Clutter,
        Vegetation
    }

    public interface ISurfaceFeature : IDisposable
    {
        IWgs84Point Centroid { get; }
        double Height_m { get; }
        double Radius_m { get; }
        SurfaceFeatureType Type { get; }
        string Description { get; }
    }
}
