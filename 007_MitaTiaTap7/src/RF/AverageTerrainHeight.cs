using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;

namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Averages terrain elevation over the stretch of a path that lies between two distances from
    /// its start, measured only over the points up to and including numPathPointsToUse - 1.
    /// </summary>
    public static class AverageTerrainHeight
    {
        /// <summary>
        /// Average terrain height between 3000 and 15000 metres
        /// </summary>
        /// <param name="path">Path</param>
        /// <param name="numPathPointsToUse">
        ///  path elevation points to use (i.e not account for elevation beyond the
        ///  Rx antenna) 
        /// </param>
        /// <param name="pathElevation">Elevation points</param>
        /// <returns>The average height</returns>
        public static double Calculate(IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, IList<double> pathElevation)
        {
            path.ThrowIfNull<IWgs84ConstantAzimuthPathBasic>();
            pathElevation.ThrowIfNull<IList<double>>();

            Validate.Require<ArgumentOutOfRangeException>(
                numPathPointsToUse <= path.Path.Count,
                "numPathPointsToUse greater than points in path");

            Validate.Require<ArgumentOutOfRangeException>(
                numPathPointsToUse > 0,
                "numPathPointsToUse must be greater than 0");

            Validate.Require<ArgumentOutOfRangeException>(
                numPathPointsToUse <= pathElevation.Count,
                "numPathPointsToUse greater than points in path elevations");

            // Uses the 3000 m to 15000 m window; the checks above repeat those of the overload so
            // that errors are raised before any distance lookup.
            double aveTerrain_h = Calculate(path, numPathPointsToUse, pathElevation,
                3000, 15000);

            return aveTerrain_h;
        }
        
        /// <summary>
        /// Average terrain height between 3000 and 15000 metres
        /// </summary>
        /// <param name="path">Path</param>
        /// <param name="numPathPointsToUse">
        ///  path elevation points to use (i.e not account for elevation beyond the
        ///  Rx antenna) 
        /// </param>
        /// <param name="pathElevation">Elevation points</param>
        /// <param name="minInclusiveDistance_m">distance from start of path [default 3km]</param>
        /// <param name="maxInclusiveDistance_m">distance from start of path [default 15km]</param>
        /// <returns>The average height</returns>
        public static double Calculate(IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse,
            IList<double> pathElevation, double minInclusiveDistance_m,
            double maxInclusiveDistance_m)
        {
            path.ThrowIfNull<IWgs84ConstantAzimuthPathBasic>();
            pathElevation.ThrowIfNull<IList<double>>();

            Validate.Require<ArgumentOutOfRangeException>(
                numPathPointsToUse <= path.Path.Count,
                "numPathPointsToUse greater than points in path");

            Validate.Require<ArgumentOutOfRangeException>(
               numPathPointsToUse > 0,
               "numPathPointsToUse must be greater than 0");

            Validate.Require<ArgumentOutOfRangeException>(
                numPathPointsToUse <= pathElevation.Count,
                "numPathPointsToUse greater than points in path elevations");

            double aveTerrain_h = 0;

            // The last point in use sets the effective path length, so points beyond the receive
            // end never count toward the window.
            double pathLength = path.Path[numPathPointsToUse - 1].Distance_m;
            
            // A path no longer than the lower bound has no points in the window and returns 0, not
            // an average.
            if (pathLength > minInclusiveDistance_m)
            {
                int i0 = path.FindIndexOfFirstGreaterOrEqual(numPathPointsToUse,
                    minInclusiveDistance_m);

                // When the path ends inside the window, averaging runs to the last point in use.
                int i1 = numPathPointsToUse - 1;

                if (pathLength > maxInclusiveDistance_m)
                {
                    i1 = path.FindIndexOfLastLessOrEqual(numPathPointsToUse,
                        maxInclusiveDistance_m);
                }

                // A negative start index means no point lies at or beyond the lower bound, and the
                // result stays 0.
                if (i0 >= 0 && i1 <= numPathPointsToUse)
                {
                    double sum = 0;

                    for (int i = i0; i <= i1; i++)
                        sum += pathElevation[i];

                    // Both ends are inclusive, e.g. i0 = 3 and i1 = 14 average 12 elevations.
                    int numForAve = i1 - i0 + 1;

                    aveTerrain_h = sum / numForAve;
                }
             }

            return aveTerrain_h;
        }
    }
}
