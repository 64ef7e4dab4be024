using System;
using MitaTia.Tap7.Common.Math;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.Extensions
{
    /// <summary>
    /// Lookups by distance along a constant-azimuth path, whose points run in increasing distance
    /// from the start.
    /// </summary>
    public static class Wgs84ConstantAzimuthPathExtensions
    {
        /// <summary>
        /// Index of the first of the first numPathPointsToUse points whose distance is at least
        /// distance_m, or -1 when there is none.
        /// </summary>
        public static int FindIndexOfFirstGreaterOrEqual(this IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double distance_m)
        {
            path.ThrowIfNull();
            int n = Math.Min(numPathPointsToUse, path.Path.Count);
            for (int i = 0; i < n; i++)
            {
                if (path.Path[i].Distance_m >= distance_m)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Index of the last of the first numPathPointsToUse points whose distance is at most
        /// distance_m, or -1 when there is none.
        /// </summary>
        public static int FindIndexOfLastLessOrEqual(this IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double distance_m)
        {
            path.ThrowIfNull();
            int n = Math.Min(numPathPointsToUse, path.Path.Count);
            for (int i = n - 1; i >= 0; i--)
            {
                if (path.Path[i].Distance_m <= distance_m)
                    return i;
            }
            return -1;
        }

        /// <summary>
        /// Ground elevation (ElevationList) at distance_m along the path, interpolated linearly
        /// between the two points around it; held at the end values beyond either end.
        /// </summary>
        public static double LinearInterpolateElevationAlongPathAt(this IWgs84ConstantAzimuthPathBasic path, double distance_m)
        {
            path.ThrowIfNull();
            var elevations = path.ElevationList;
            int last = path.Path.Count - 1;
            int i1 = path.FindIndexOfFirstGreaterOrEqual(path.Path.Count, distance_m);
            if (i1 < 0)
                return elevations[last];
            if (i1 == 0)
                return elevations[0];
            return LinearInterpolator.Interpolate(path.Path[i1 - 1].Distance_m, elevations[i1 - 1],
                                                  path.Path[i1].Distance_m, elevations[i1], distance_m);
        }
    }
}
