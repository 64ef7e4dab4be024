/*
 * Declares a map layer that carries a Basemap value, which is a concrete type here rather than
 * IBasemap.
 */
namespace MitaTia.Tap7.Mapper
{
    public interface IBasemapLayer : ILayer
    {
        Basemap Basemap { get; }
    }
}
