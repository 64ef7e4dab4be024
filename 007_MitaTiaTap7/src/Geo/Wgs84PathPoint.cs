using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// A point on a constant-azimuth path with its distance from the path start. The azimuth is
    /// read from the path on each call, since one path constructor sets it after making its
    /// points.
    /// </summary>
    public class Wgs84PathPoint : IWgs84PathPoint
    {
        private readonly IWgs84ConstantAzimuthPathBasic _path;

        public Wgs84PathPoint(IWgs84ConstantAzimuthPathBasic path, IWgs84Point point, double distance_m)
        {
            path.ThrowIfNull();
            point.ThrowIfNull();
            _path = path;
            Point = point;
            Distance_m = distance_m;
        }

        public IWgs84Point Point { get; private set; }

        IWgs84PointBasic IWgs84PathPointBasic.Point
        {
            get { return Point; }
        }

        public double Distance_m { get; private set; }

        public double Azimuth_deg
        {
            get { return _path.Azimuth_deg; }
        }

        public override string ToString()
        {
            return string.Format("Wgs84PathPoint: {0} m @ {1} deg, {2}", Distance_m, Azimuth_deg, Point);
        }
    }
}
