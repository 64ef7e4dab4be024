/*
 * Read-only contract for one Tap6 surface feature: an identifier, a position and datum, base,
 * height and radius each with a unit string, and type and descriptive text.
 */
namespace MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures
{
    public interface ITap6SurfaceFeature
    {
        string OBS_ID { get; }
        double OBS_LAT { get; }
        double OBS_LON { get; }
        string OBS_DATUM { get; }
        double OBS_BASE { get; }
        string OBS_BASEUN { get; }
        double OBS_HGT { get; }
        string OBS_HGTUN { get; }
        double OBS_RADIUS { get; }
        string OBS_RADUN { get; }
        string OBS_TYPE { get; }
        string OBS_DESC { get; }
        string OBS_CALC { get; }
        string OBS_LULC { get; }
    }
}
