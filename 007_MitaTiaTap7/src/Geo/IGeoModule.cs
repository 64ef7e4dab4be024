/*
 * Single access point to the geo layer's settings and its factories for spatial references,
 * elevation, Lulc, surface features, vectors, interpolators and study result shapefiles, plus the
 * default land use encoding.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IGeoModule
    {
        IGeoSettings Settings { get; }
        ISpatialReferenceFactory SpatialReferenceFactory { get; }
        IElevationSourceFactory ElevationSourceFactory { get; }
        ILulcFactory LulcSourceFactory { get; }
        ILulcEncoding DefaultLandUseEncoding { get; }
        ISurfaceFeatureSourceFactory SurfaceFeatureSourceFactory { get; }
        Vector.IVectorSourceFactory VectorSourceFactory { get; }
        IInterpolatorFactory InterpolatorFactory { get; }
        Study.IStudyResultShapefileBuilderFactory ShapefileBuilderFactory { get; }
    }
}
