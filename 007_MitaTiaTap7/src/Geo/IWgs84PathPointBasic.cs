/*
 * A path sample: a basic point with its distance and azimuth.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IWgs84PathPointBasic
    {
        IWgs84PointBasic Point { get; }

        double Distance_m { get; }

        double Azimuth_deg { get; }
    }
}
