/*
 * Outcome of one interpolation; NoData is 0, so it is the enum's default value.
 */
namespace MitaTia.Tap7.Geo
{
    public enum RasterInterpolationStatus
    {
        NoData = 0,
        FullySatisfied = 1,
        Degraded = 2
    }
}
