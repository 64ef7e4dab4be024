/*
 * Geo settings: a coordinate bounds check switch, a default log category and an elevation catalog
 * path.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IGeoSettings
    {
        bool CoordinateBoundsCheck { get; set; }
        string DefaultLogCategory { get; }
        string DefaultElevationCatalogPath { get; set; }
    }
}
