/*
 * Decides with a bool whether one path point is included in the study.
 */
#region using
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPointFilter
    {
        bool Include(IWgs84PointBasic pathPoint);
    }
}
