using System;
using static MitaTia.Tap7.Common.Units.Angle;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Specification to define a ray from a point of origin. 
    /// </summary>
    public class PolarVector : IPolarVector
    {
        /// <summary>
        /// Constructor: a zero vector, which the checks below would refuse.
        /// </summary>
        public PolarVector()
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="azDeg"></param>
        /// <param name="distm"></param>
        public PolarVector (double azDeg, double distm)
        {
            // The azimuth must lie within DegRange.
            if (!DegRange.InRange(azDeg))
                throw new ArgumentOutOfRangeException("azDeg");
            // The distance must be above 0.
            if (distm <= 0)
                throw new ArgumentOutOfRangeException("distm");
            Azimuth_deg = azDeg;
            Distance_m = distm;
        }

        #region ILatlonPolarVector Members

        /// <summary>
        /// Initial Azimuth, in degrees.
        /// </summary>
        public double Azimuth_deg { get; private set; }

        /// <summary>
        /// Total distance traveled, in meters.
        /// </summary>
        public double Distance_m { get; private set; }

        #endregion ILatlonPolarVector Members

        public override string ToString ()
        {
            var result = string.Format("PolarVector: Azimuth_deg = {0}, Distance = {1}", Azimuth_deg, Distance_m);
            return result;
        }
    }
}
