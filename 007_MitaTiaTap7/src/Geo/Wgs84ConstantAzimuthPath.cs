/*
 * Builds the points of a path that keeps one azimuth over the WGS84 ellipsoid, each tagged with
 * its distance from the start, by translating the start point again and again along that azimuth
 * in fixed steps. Two constructors take an azimuth and length, or two end points whose azimuth and
 * distance come from BearingTo. Both set Azimuth_deg, Distance_m and Step_m before calling
 * BuildPathPointList, which reads them. A third constructor makes a one-point path. StartPt, EndPt
 * and the elevation lists all read the same read-only list.
 */
using System.Collections.Generic;
using System;
using System.Text;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Collections;
using NLog;
using System.Linq;

namespace MitaTia.Tap7.Geo 
{
    /// <summary>
    /// <para>
    /// Build complete list of path points and distances from the start point along the path
    /// </para>
    /// </summary>
    public class Wgs84ConstantAzimuthPath : IWgs84ConstantAzimuthPath, IWgs84ConstantAzimuthPathBasic
    {
        /// <summary>
        /// Set once by a constructor and holds at least one point, so StartPt and EndPt can index
        /// it without a count check.
        /// </summary>
        IList<IWgs84PathPoint> _path;
       
        public Wgs84ConstantAzimuthPath(IWgs84Point startPt, 
                                        double azimuth_deg, 
                                        double length_m, 
                                        double step_m) 
        {
            startPt.ThrowIfNull();

            // Only the open interval (-360, 360) is accepted: 359.9 passes, while 360 and -360
            // throw.
            if (azimuth_deg <= -360.0 || azimuth_deg >= 360.0) throw new ArgumentOutOfRangeException("azimuth_deg", "Azimuth range (-360,360)");
                
            Validate.IsGreater<double, ArgumentException>(length_m, 0.0, "Path step must be greater than 0");
            Validate.IsGreater<double, ArgumentException>(step_m, 0.0, "Path step must be greater than 0");

            Azimuth_deg = azimuth_deg;
            Distance_m = length_m;
            Step_m = step_m;

            // The end point is computed from the full length, so the path ends exactly at length_m
            // and not at the last whole step.
            var endPt = startPt.TranslateTo(azimuth_deg, length_m);
            BuildPathPointList(startPt, endPt);

        }//end ctor

        public Wgs84ConstantAzimuthPath(IWgs84Point startPt, IWgs84Point endPt, double step_m)
        {
            startPt.ThrowIfNull();
            endPt.ThrowIfNull();

            Validate.IsGreater<double, ArgumentException>(step_m, 0.0, "Path step must be greater than 0");

            double az, revAz, dist;
            // The forward azimuth and distance become the values that BuildPathPointList steps
            // along from startPt.
            startPt.BearingTo(endPt, out az, out revAz, out dist);

            Azimuth_deg = az;
            Distance_m = dist;
            Step_m = step_m;

            
            BuildPathPointList(startPt,endPt);

        }//end ctor

        /// <summary>
        /// Builds a one-point path with no stepping, so a step of 0 is allowed here. The azimuth is
        /// fixed at 0, and distance_m is stored both on the point and as Distance_m.
        /// </summary>
        public Wgs84ConstantAzimuthPath(IWgs84Point onePt, double distance_m, double step_m)
        {
            onePt.ThrowIfNull();

            Validate.IsGreaterOrEqual<double, ArgumentException>(step_m, 0.0, "Path step must be greater than or equal to 0");
            var buildPathPointList = new List<IWgs84PathPoint>()
                                 {
                                     new Wgs84PathPoint(this, onePt, distance_m)
                                 };
            _path = buildPathPointList.AsReadOnly();

            Azimuth_deg = 0.0;
            Distance_m = distance_m;
            Step_m = step_m;
            
        }//end ctor




        public IList<IWgs84PathPoint> Path
        {
            get { return _path; }
        }

        IList<IWgs84PathPointBasic> IWgs84ConstantAzimuthPathBasic.Path
        {
            // Wraps the same list in a new view on each call, typed to the basic interface.
            get { return new ReadonlyList<IWgs84PathPointBasic, IWgs84PathPoint>(_path); }
        }

        public IList<double> ElevationList
        {
            get { return new Wgs84PathElevationList(Path); }
        }

        public IList<double> ElevationPlusObstructionList
        {
            get { return new Wgs84PathElevationPlusObstructionList(Path); }
        }

        public IWgs84PathPoint StartPt
        {
            get { return _path[0]; }
        }

        IWgs84PathPointBasic IWgs84ConstantAzimuthPathBasic.StartPt
        {
            get { return StartPt; }
        }

        public IWgs84PathPoint EndPt
        {
            get { return _path[_path.Count - 1]; }
        }

        IWgs84PathPointBasic IWgs84ConstantAzimuthPathBasic.EndPt
        {
            get { return EndPt; }
        }

        /// <summary>
        /// <para>
        ///   Azimuth in degrees, as passed to the constructor or inferred from the end points
        /// </para>
        /// </summary>
        public double Azimuth_deg { get; private set; }

        /// <summary>
        /// <para>
        ///   Total distance of the path in meters
        /// </para>
        /// </summary>
        public double Distance_m { get; private set; }

        /// <summary>
        /// <para>
        ///   Distance in meters between points on the path
        /// </para>
        /// </summary>
        public double Step_m { get; private set; }




        private void BuildPathPointList(IWgs84Point startPt, IWgs84Point endPt)
        {
            double steps = Distance_m/Step_m;
            // Sets the list capacity. For example, 1000 m with a 300 m step gives 3.33 steps,
            // rounded up to 4, plus the start point makes 5: start, 300, 600, 900 and end.
            int numPoints = (int) Math.Ceiling(steps) + 1;
            
            var workingPath=new List<IWgs84PathPoint>(numPoints);
            
            var startWgs84PathPoint = new Wgs84PathPoint(this,  startPt, 0.0D);
            workingPath.Add(startWgs84PathPoint);

            Wgs84PathPoint lastWorkingPoint = null;
            // Each point is translated from startPt, not from the previous point. The strict <
            // keeps the loop from emitting a point at Distance_m itself, though summed floating
            // steps can land just below it.
            for (double dist = Step_m; dist < Distance_m; dist += Step_m)
            {
                var nextPt = startPt.TranslateTo(Azimuth_deg,dist);
                var nextWgs84PathPoint = new Wgs84PathPoint(this, nextPt, dist);
                lastWorkingPoint = nextWgs84PathPoint;
                workingPath.Add(nextWgs84PathPoint);
            }

            // The tolerance is 1% of the step, used to decide whether the last stepped point
            // already sits at the end.
            double epsilon = 0.01 * Step_m;

            if (lastWorkingPoint != null)
            {
                double epsilonTest = lastWorkingPoint.Distance_m - Distance_m;
                if (Math.Abs(epsilonTest) > epsilon)
                {
                    // With 1000 m and a 250 m step the last point is at 750, which is 250 m short
                    // (more than 2.5 m), so the end point is appended.
                    workingPath.Add(new Wgs84PathPoint(this, endPt, Distance_m));
                }
                else //overwrite the last one, it is very close to the end point already
                {
                    // Replacing the last point instead of appending keeps two nearly equal points
                    // from ending the path.
                    workingPath[workingPath.Count - 1] = new Wgs84PathPoint(this, endPt, Distance_m);
                }
            }
            else
            {
                //no working point, and if the points are far apart set the endpoint
                if (Distance_m > epsilon)
                {
                    workingPath.Add(new Wgs84PathPoint(this, endPt, Distance_m));
                }
                    
            }
            

            _path = workingPath.AsReadOnly();

        }//end BuildPathPointList

        /// <summary>
        /// <para>Basic Format for passing to log</para>
        /// </summary>
        public override string ToString()
        {
            var sb=new StringBuilder();
            sb.Append("Wgs84ConstantAzimuthPath");
            sb.AppendFormat("   Start Point:  {0}\n", StartPt);
            sb.AppendFormat("   Az (deg):     {0}\n", Azimuth_deg);
            sb.AppendFormat("   Distance (m): {0}\n", Distance_m);
            sb.AppendFormat("   Step (m):     {0}\n", Step_m);
            // Point count reflects the end-point handling above, not just Distance_m / Step_m.
            sb.AppendFormat("   Num Points:   {0}\n", Path.Count);

            return sb.ToString();
        }
    }


}
