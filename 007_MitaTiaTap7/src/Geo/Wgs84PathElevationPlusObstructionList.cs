using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Live read-only view of the ground elevation plus obstruction height
    /// (ElevationPlusObstruction_m) of a path's points, index for index.
    /// </summary>
    public class Wgs84PathElevationPlusObstructionList : Wgs84PathElevationList
    {
        public Wgs84PathElevationPlusObstructionList(IList<IWgs84PathPoint> path)
            : base(path)
        {
        }

        protected override double ValueOf(IWgs84PathPoint pathPoint)
        {
            return pathPoint.Point.ElevationPlusObstruction_m;
        }
    }
}
