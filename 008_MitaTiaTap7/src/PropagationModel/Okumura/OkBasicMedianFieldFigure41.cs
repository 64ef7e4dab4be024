/*
 * Computes a basic median dB value from the Figure41 curve families in two interpolation stages.
 * Each of the four figures is created once, and one is chosen by frequency. The clamped distance
 * is evaluated on six neighbouring HAAT curves, and an Akima spline across those six HAATs gives
 * the value at the clamped HAAT. Paths longer than 100 km then receive an extra logarithmic
 * reduction.
 */
using System;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal static class OkBasicMedianFieldFigure41
    {
        private static readonly Figure41A Fig41A;
        private static readonly Figure41B Fig41B;
        private static readonly Figure41C Fig41C;
        private static readonly Figure41D Fig41D;

        private static readonly double[] FreqList;

        static OkBasicMedianFieldFigure41()
        {
            Fig41A = new Figure41A();
            Fig41B = new Figure41B();
            Fig41C = new Figure41C();
            Fig41D = new Figure41D();

            FreqList = new[] { 150d, 450, 900d, 1500d };
        }

        public static double Interpolate_dB(double freq_MHz, double haat_m, double pathlength_km)
        {
            Figure41BaseClass figureToUse = Fig41D;

            // The thresholds are midpoints between FreqList neighbours: below 300 MHz selects
            // Figure41A, below 675 MHz Figure41B, below 1200 MHz Figure41C, and anything else
            // Figure41D. For example, 500 MHz fails the first test and passes the second.
            if (freq_MHz < (FreqList[1] + FreqList[0]) / 2)
            {
                figureToUse = Fig41A;
            }
            else if (freq_MHz < (FreqList[2] + FreqList[1]) / 2)
            {
                figureToUse = Fig41B;
            }
            else if (freq_MHz < (FreqList[3] + FreqList[2]) / 2)
            {
                figureToUse = Fig41C;
            }

            // Clamping keeps both spline stages inside their sampled ranges. A HAAT below the
            // first list entry is treated as that entry, and a 150 km path is read as 100 km.
            double tmpHaat = System.Math.Min(haat_m, figureToUse.HaatList[figureToUse.HaatList.Length - 1]);
            tmpHaat = System.Math.Max(tmpHaat, figureToUse.HaatList[0]);

            double tmpDistance = System.Math.Min(pathlength_km, figureToUse.DistanceList[figureToUse.DistanceList.Length - 1]);
            tmpDistance = System.Math.Max(tmpDistance, figureToUse.DistanceList[0]);

            int hi = figureToUse.LookupCurveIndex(tmpHaat);

            // The window starts two below hi and is pulled back into range. With the eleven HAATs
            // of Figures 41B to 41D, i ends in 0..5; for example, hi 9 gives 7, then 5, covering
            // 200 to 1000 m.
            int i = System.Math.Max(hi - 2, 0);
            i = System.Math.Min(i, figureToUse.HaatList.Length-6);

            var curve1 = figureToUse.CurveTable[figureToUse.HaatList[i]];
            var curve2 = figureToUse.CurveTable[figureToUse.HaatList[i+1]];
            var curve3 = figureToUse.CurveTable[figureToUse.HaatList[i+2]];
            var curve4 = figureToUse.CurveTable[figureToUse.HaatList[i+3]];
            var curve5 = figureToUse.CurveTable[figureToUse.HaatList[i+4]];
            var curve6 = figureToUse.CurveTable[figureToUse.HaatList[i+5]];

            double[] atten = { curve1.Interpolate(tmpDistance), curve2.Interpolate(tmpDistance), curve3.Interpolate(tmpDistance), curve4.Interpolate(tmpDistance), curve5.Interpolate(tmpDistance), curve6.Interpolate(tmpDistance) };
            double[] haatList = { figureToUse.HaatList[i], figureToUse.HaatList[i+1], figureToUse.HaatList[i + 2], figureToUse.HaatList[i + 3], figureToUse.HaatList[i + 4], figureToUse.HaatList[i + 5] };

            var haatSpline = new MathNet.Numerics.Interpolation.Algorithms.AkimaSplineInterpolation(haatList, atten);
            double TerrainDB = haatSpline.Interpolate(tmpHaat);

            // if pathlength > 100, apply free space correction
            if (pathlength_km > 100)
            {
                // This step uses the unclamped length. At 100 km the term is zero; at 200 km it is
                // 20*log10(200)-40, so about 6.02 dB is subtracted from the 100 km curve value.
                TerrainDB -= 20 * System.Math.Log10(pathlength_km) - 40;
            }

            return TerrainDB;
        }
    }
}
