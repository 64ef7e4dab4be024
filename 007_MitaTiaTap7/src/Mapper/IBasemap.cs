/*
 * Declares a basemap by a single URL string.
 */
namespace MitaTia.Tap7.Mapper
{
    public interface IBasemap
    {
        string BasemapUrl { get; }
    }
}
