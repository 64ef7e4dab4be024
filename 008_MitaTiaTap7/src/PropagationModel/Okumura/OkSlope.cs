using System.Collections.Generic;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// One slope correction curve: correction in dB over the average terrain slope in m/km (mrad).
    /// </summary>
    internal abstract class OkSlopeBaseClass
    {
        public abstract Common.Collections.InterpolatableTable CurveTable { get; }

        public abstract double[] SlopeList { get; }
    }

    /// <summary>
    /// Average path slope correction (K4): OkSlope60P for a rising slope, OkSlope10N or OkSlope30N
    /// for a falling one, by the path length nearest their 10 and 30 km (bands switch at 20 km).
    /// </summary>
    internal static class OkSlope
    {
        private static readonly OkSlope10N Slope10N = new OkSlope10N();
        private static readonly OkSlope30N Slope30N = new OkSlope30N();
        private static readonly OkSlope60P Slope60P = new OkSlope60P();

        /// <summary>
        /// The slope is the least-squares slope of the terrain over the last 10 km before the
        /// receiver (the whole path when it is shorter), positive when the ground rises towards the
        /// receiver; the curves hold their end values beyond their range.
        /// </summary>
        public static double Interpolate_dB(IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double pathLength_km)
        {
            var slope_m_per_km = AverageSlope_m_per_km(path, numPathPointsToUse, pathLength_km * 1000.0 - 10000.0);

            OkSlopeBaseClass curve = Slope60P;
            if (slope_m_per_km < 0)
            {
                curve = pathLength_km < 20.0 ? (OkSlopeBaseClass)Slope10N : Slope30N;
            }
            return curve.CurveTable.LinearInterpolate(slope_m_per_km);
        }

        /// <summary>
        /// Least-squares slope, in m/km, of the elevations of the path points from fromDistance_m on.
        /// </summary>
        internal static double AverageSlope_m_per_km(IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double fromDistance_m)
        {
            var xs = new List<double>();
            var ys = new List<double>();
            for (var i = 0; i < numPathPointsToUse; i++)
            {
                if (path.Path[i].Distance_m < fromDistance_m) continue;
                xs.Add(path.Path[i].Distance_m / 1000.0);
                ys.Add(path.Path[i].Point.Elevation_m);
            }
            if (xs.Count < 2) return 0.0;

            double mx = 0, my = 0;
            for (var i = 0; i < xs.Count; i++)
            {
                mx += xs[i];
                my += ys[i];
            }
            mx /= xs.Count;
            my /= xs.Count;
            double sxy = 0, sxx = 0;
            for (var i = 0; i < xs.Count; i++)
            {
                sxy += (xs[i] - mx) * (ys[i] - my);
                sxx += (xs[i] - mx) * (xs[i] - mx);
            }
            return sxx > 0 ? sxy / sxx : 0.0;
        }
    }
}
