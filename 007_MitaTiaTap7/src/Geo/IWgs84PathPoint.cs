/*
 * Path point whose Point property hides the basic one with a full IWgs84Point.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IWgs84PathPoint : IWgs84PathPointBasic
    {
        IWgs84Point Point { get; }
    }
}
