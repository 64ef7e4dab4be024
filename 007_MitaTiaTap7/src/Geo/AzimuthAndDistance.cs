/*
 * Pairs an azimuth in degrees with a distance in metres and compares pairs field by field with a
 * tolerance.
 */
#region

using System;

#endregion

namespace MitaTia.Tap7.Geo
{
    using MitaTia.Tap7.Common.Units;
    using MitaTia.Tap7.Common.Utility;
    using MitaTia.Tap7.Common.Utility.Extensions;

    public class AzimuthAndDistance: IAzimuthAndDistance, IEquatable<IAzimuthAndDistance>
    {
        public AzimuthAndDistance() { }

        /// <summary>
        /// Throws ArgumentException for a negative distance and stores the azimuth through
        /// Angle.WrapRange360Deg; the public setters skip both checks.
        /// </summary>
        public AzimuthAndDistance(double azimuth_deg, double distance_m)
        {
            Validate.Require<ArgumentException>(distance_m >= 0, "distance must be >= 0");
            Azimuth_deg = Angle.WrapRange360Deg(azimuth_deg);
            Distance_m = distance_m;
        }

        #region IAzimuthAndDistance Members

        public double Azimuth_deg { get; set; }
        public double Distance_m { get; set; }

        #endregion

        #region Equality

        /// <summary>
        /// Null is unequal; otherwise both fields must agree under EqualsWithTolerance rather than
        /// exact ==.
        /// </summary>
        public bool Equals(IAzimuthAndDistance other)
        {
            if (other == null)
            {
                return false;
            }
            var r = Azimuth_deg.EqualsWithTolerance(other.Azimuth_deg) &&
                    Distance_m.EqualsWithTolerance(other.Distance_m);
            return r;
        }

        #endregion
    }
}
