using System.Collections.Generic;
using MitaTia.Tap7.Common.Math;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Rolling hilly terrain correction from Figure 28: the gain over the terrain undulation
    /// height, the interdecile range (10 % to 90 %) of the elevations within distFromRx_km of the
    /// receiver. Between the 453, 922 and 1430 MHz curves the gain is interpolated linearly in
    /// frequency; beyond them and beyond 10 to 500 m the edge values hold.
    /// </summary>
    internal static class OkRollingHillsFigure28
    {
        private static readonly Figure28 Fig28 = new Figure28();

        /// <summary>
        /// With locationOnHills the receiver's place on the undulation is added: at the top decile
        /// the median loss is taken back, at the bottom decile it is doubled, and in between the
        /// share follows the receiver ground height linearly.
        /// </summary>
        public static double Interpolate_dB(double freq_MHz, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double pathLength_km, double distFromRx_km, bool locationOnHills)
        {
            var heights = new List<double>();
            var from_m = (pathLength_km - distFromRx_km) * 1000.0;
            for (var i = 0; i < numPathPointsToUse; i++)
            {
                if (path.Path[i].Distance_m >= from_m)
                    heights.Add(path.Path[i].Point.Elevation_m);
            }
            if (heights.Count < 2) return 0.0;

            heights.Sort();
            var h10 = Percentile(heights, 0.1);
            var h90 = Percentile(heights, 0.9);
            var deltaH_m = h90 - h10;

            var freqs = Fig28.FrequencyList;
            var hs = Fig28.HeightList;
            var f = System.Math.Min(System.Math.Max(freq_MHz, freqs[0]), freqs[freqs.Length - 1]);
            var dh = System.Math.Min(System.Math.Max(deltaH_m, hs[0]), hs[hs.Length - 1]);
            var i1 = Fig28.LookupCurveIndex(f);
            var i2 = System.Math.Min(i1 + 1, freqs.Length - 1);
            var kh = LinearInterpolator.Interpolate(freqs[i1], Fig28.CurveTable[freqs[i1]].Interpolate(dh),
                                                    freqs[i2], Fig28.CurveTable[freqs[i2]].Interpolate(dh), f);

            if (locationOnHills && deltaH_m > 0)
            {
                var rxGround_m = path.Path[numPathPointsToUse - 1].Point.Elevation_m;
                var place = (rxGround_m - Percentile(heights, 0.5)) / (deltaH_m / 2.0);
                place = System.Math.Min(System.Math.Max(place, -1.0), 1.0);
                kh += System.Math.Abs(kh) * place;
            }
            return kh;
        }

        private static double Percentile(IList<double> sorted, double p)
        {
            var x = p * (sorted.Count - 1);
            var i = (int)x;
            var j = System.Math.Min(i + 1, sorted.Count - 1);
            return sorted[i] + (sorted[j] - sorted[i]) * (x - i);
        }
    }
}
