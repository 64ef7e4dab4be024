namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Provides a surface feature source factory.
    /// </summary>
    internal class SurfaceFeatureSourceFactory : ISurfaceFeatureSourceFactory
    {
        public ISurfaceFeatureSource CreateSource()
        {
            // Each call returns a new source; nothing is shared between the instances.
            return new SurfaceFeatureSource();
        }
    }
}
