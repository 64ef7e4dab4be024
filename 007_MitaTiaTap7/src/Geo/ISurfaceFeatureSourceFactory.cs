/*
 * Creates a surface feature source, whose Create overloads take the source names.
 */
namespace MitaTia.Tap7.Geo
{
    public interface ISurfaceFeatureSourceFactory
    {
        ISurfaceFeatureSource CreateSource();
    }
}
