using MitaTia.Tap7.Geo;


namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Filter that includes all study points.
    /// </summary>
    public class AllStudyPointFilter : IStudyPointFilter
    {
        /// <summary>
        /// Every point passes, so the whole path is studied whatever the point is.
        /// </summary>
        public bool Include (IWgs84PointBasic pathPoint)
        {
            return true;
        }
    }
}
