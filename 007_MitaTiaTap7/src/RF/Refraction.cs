using System;
using System.Collections.Generic;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Earth curvature correction for path profiles under an effective earth factor k.
    /// </summary>
    public static class Refraction
    {
        private const double gamma_a = 1.57E-7;
        /// <summary>
        /// Must stay equal to gamma_a / 2.
        /// </summary>
        private const double half_gamma_a = 7.85E-8; // = 1.57E-7/2.0;


        /// <summary>
        ///  h' = h +  (γa/2kCurve)*distance_m*(totalPathLength_m - distance_m)
        ///  Where γa = 1.57 x 10^-7 ; i.e  the 2/3 earth bulge factor
        ///  k = curve factor
        /// </summary>
        /// <param name="kCurve">kCurve - earth bend factor</param>
        /// <param name="elevation_m">MSL</param>
        /// <param name="totalPathLength_m">total path length</param>
        /// <param name="distance_m">partial path length (i.e distance along the path)</param>
        /// <returns>the earth-bulged elevation MSL</returns>
        public static double BendUp(double kCurve, double elevation_m,
            double totalPathLength_m, double distance_m)
        {
            Validate.Require<ArgumentOutOfRangeException>(
               Ranges.Elevation_m.InRange(elevation_m), "Elevation out-of-range");

            Validate.Require<ArgumentOutOfRangeException>(totalPathLength_m > 0.0,
                "Total path length less than zero");

            Validate.Require<ArgumentOutOfRangeException>(distance_m >= 0.0,
                "Partial path length less than zero");

            Validate.Require<ArgumentOutOfRangeException>(totalPathLength_m >= distance_m,
                "Total path length less than partial path length");

            double delta = elevation_m + BendDelta_Impl(kCurve, 
                totalPathLength_m, distance_m);

            return delta;
        }

        /// <summary>
        /// This returns the bend delta only i.e does not return the added
        /// elevation value
        /// </summary>
        /// <param name="kCurve">kCurve - earth bend factor</param>
        /// <param name="path">path</param>
        /// <param name="numPathPointsToUse">number of points to use 
        /// (reflects the breakdown of total path length with respect to the Rx path section)</param>
        /// <param name="pathDistance_m">path length (extent of the path)</param>
        /// <returns>The elevation offsets to apply across the path</returns>
        public static IList<double> BendUpOffsets(double kCurve,
            IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double pathDistance_m)
        {
            path.ThrowIfNull<IWgs84ConstantAzimuthPathBasic>();

            List<double> bulgedElevations = new List<double>(numPathPointsToUse);

            // numPathPointsToUse must not exceed path.Path.Count; this overload does not check it.
            for (int i = 0; i < numPathPointsToUse; i++)
            {
                IWgs84PathPointBasic pt = path.Path[i];

               double val = BendDelta_Impl(kCurve, pathDistance_m, pt.Distance_m);

                bulgedElevations.Add(val);
            }

            return bulgedElevations.AsReadOnly();
        }

        /// <summary>
        /// Earth bulges
        /// </summary>
        /// <param name="kCurve">curve factor</param>
        /// <param name="path">path</param>
        /// <param name="numPathPointsToUse">number of points to use (reflects the breakdown of total
        /// path length with respecgt to the Rx path section)</param>
        /// <param name="pathDistance_m">path length (extent of the path)</param>
        /// <returns>bulged effective elevations (MSL)</returns>
        public static IList<double> BendUp(double kCurve, 
            IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double pathDistance_m)
        {
            path.ThrowIfNull<IWgs84ConstantAzimuthPathBasic>();

            List<double> bulgedElevations = new List<double>(numPathPointsToUse);

            for (int i = 0; i < numPathPointsToUse; i++)
            {
                IWgs84PathPointBasic pt = path.Path[i];
                

                // An elevation outside the valid range, such as nodata, keeps its raw elevation
                // plus obstruction and gets no bulge.
                double val = pt.Point.ElevationPlusObstruction_m;

                if (Ranges.Elevation_m.InRange(pt.Point.Elevation_m))
                {
                    val = pt.Point.ElevationPlusObstruction_m +
                          BendDelta_Impl(kCurve, pathDistance_m, pt.Distance_m);
                }
                else
                {
                    NLog.LogManager.GetCurrentClassLogger().Warn("Out-of-range elevation {0} (is this nodata?)",
                        pt.Point.Elevation_m);
                }

                bulgedElevations.Add(val);
            }

            return bulgedElevations.AsReadOnly();
        }

        /// <summary>
        ///  = (γa/2kCurve)*distance_m*(totalPathLength_m - distance_m)
        ///  Where γa = 1.57 x 10^-7 ; i.e  the 2/3 earth bulge factor
        ///  k = curve factor
        /// </summary>
        /// <param name="kCurve">earth bend factor</param>
        /// <param name="totalPathLength_m">total path length</param>
        /// <param name="distance_m">partial path length (i.e distance along the path)</param>
        /// <returns>earth bend delta in metres</returns>
        private static double BendDelta_Impl(double kCurve,
            double totalPathLength_m, double distance_m)
        {
            // A k of effectively zero returns no bulge rather than dividing by zero.
            if (Math.Abs(kCurve) < 5E-323)
                return 0;
            
            double bend = half_gamma_a / kCurve;

            // The bulge is largest at mid-path and 0 at either end. For example, k = 4/3 on a
            // 30000 m path gives 7.85e-8/1.333*15000*15000, about 13.2 m at the midpoint.
            double delta = bend * distance_m * (totalPathLength_m - distance_m);

            return delta;
        }
    }
}
