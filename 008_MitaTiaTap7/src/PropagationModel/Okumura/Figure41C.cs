/*
 * Holds one family of digitised curves as spline interpolators. Eleven HAAT curves, 30 to 1000 m,
 * are each sampled at 29 distances from 1 to 100 km and fitted with an Akima spline once, in the
 * static constructor. The results are kept in static fields that every instance exposes through
 * the three overridden properties. OkBasicMedianFieldFigure41.Interpolate_dB chooses this figure
 * for frequencies from 675 MHz up to, but not including, 1200 MHz. It clamps HAAT and distance to
 * these lists before evaluating six neighbouring curves.
 */
using System.Collections.Generic;
using MathNet.Numerics.Interpolation.Algorithms;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal class Figure41C : Figure41BaseClass
    {
        /// <summary>
        /// Keyed by the exact HAAT values in Fig41CHaatList. Lookups of CurveTable[HaatList[i]]
        /// would throw if a list entry had no key.
        /// </summary>
        private static readonly SortedDictionary<double, AkimaSplineInterpolation> Fig41CCurveTable;

        /// <summary>
        /// Must stay ascending and hold at least six values, because the caller slides a six-entry
        /// window over it.
        /// </summary>
        private static readonly double[] Fig41CHaatList;
        /// <summary>
        /// Shared x-values for every spline. Their first and last entries bound the distance the
        /// caller will evaluate.
        /// </summary>
        private static readonly double[] Fig41CDistances;

        static Figure41C()
        {
            Fig41CHaatList = new[] { 30d, 50d, 70d, 100d, 150d, 200d, 300d, 450d, 600d, 800d, 1000d };
            Fig41CDistances = new[] { 1, 1.5, 2d, 3d, 4d, 5d, 6d, 7d, 8d, 9d, 10d, 15d, 20d, 25d, 30d, 35d, 40d, 45d, 50d, 55d, 60d, 65d, 70d, 75d, 80d, 85d, 90d, 95d, 100d };

            // SortedDictionary keeps the curves ordered by HAAT regardless of insertion order.
            Fig41CCurveTable = new SortedDictionary<double, AkimaSplineInterpolation>();

            // Each array holds one dB value per distance, 29 in all. For example, the 100 m curve
            // below starts at 80.5 at 1 km, and the spline reproduces that value there.
            double[] atten30 = { 74.5, 69.0, 63.5, 57.0, 52.3, 48.5, 45.5, 43.5, 41.0, 39.5, 37.7, 32.0, 27.7, 23, 19.5, 15.5, 12.5, 9, 6.5, 4, 2, -0.7, -2.5, -4.3, -5.7, -7, -8.3, -9.3, -10.0 };
            AkimaSplineInterpolation spline30 = new AkimaSplineInterpolation(Fig41CDistances, atten30);
            // The key comes from the list by index, so the array order must follow the list order:
            // index 0 is 30 m and index 10 is 1000 m.
            Fig41CCurveTable[Fig41CHaatList[0]] = spline30;

            double[] atten50 = { 76.0, 71.0, 66.0, 60.5, 56.0, 52.5, 49.5, 47.3, 44.5, 43.5, 42.0, 36.3, 32.0, 27.7, 24.5, 19.7, 16.5, 13.5, 10.3, 7.5, 5.3, 3.0, 1.0, -1.3, -2.5, -4.0, -5.5, -6.3, -7.5 };
            AkimaSplineInterpolation spline50 = new AkimaSplineInterpolation(Fig41CDistances, atten50);
            Fig41CCurveTable[Fig41CHaatList[1]] = spline50;

            double[] atten70 = { 78.5, 73.5, 68.5, 63.3, 58.5, 55.7, 53.0, 51.0, 49.0, 47.0, 45.3, 39.7, 35.5, 31.0, 28.0, 23.7, 20.0, 16.5, 14.0, 10.5, 8.3, 6.0, 4.0, 2.0, 0.0, -1.5, -3.0, -4.0, -5.3 };
            AkimaSplineInterpolation spline70 = new AkimaSplineInterpolation(Fig41CDistances, atten70);
            Fig41CCurveTable[Fig41CHaatList[2]] = spline70;

            double[] atten100 = { 80.5, 76.0, 71.0, 65.7, 61.5, 57.5, 56.0, 53.7, 51.5, 49.5, 48.3, 43.0, 38.5, 34.5, 31.0, 27.0, 24.0, 20.3, 17.5, 14.5, 12.3, 9.5, 7.3, 5.3, 3.5, 2.0, -0.3, -1.5, -2.3 };
            AkimaSplineInterpolation spline100 = new AkimaSplineInterpolation(Fig41CDistances, atten100);
            Fig41CCurveTable[Fig41CHaatList[3]] = spline100;

            double[] atten150 = { 82.5, 78.0, 73.3, 68.5, 64.0, 61.0, 58.5, 56.5, 54.5, 52.5, 51.3, 46.3, 42.5, 38.5, 35.3, 30.5, 27.7, 24.3, 21.5, 18.5, 16.3, 14.0, 11.5, 9.3, 7.5, 5.7, 4.0, 2.5, 0.0 };
            AkimaSplineInterpolation spline150 = new AkimaSplineInterpolation(Fig41CDistances, atten150);
            Fig41CCurveTable[Fig41CHaatList[4]] = spline150;

            double[] atten200 = { 84.5, 80.0, 75.5, 70.3, 66.3, 64.0, 61.3, 59.5, 57.5, 56.0, 54.5, 49.5, 45.7, 42.0, 38.5, 34.7, 31.0, 27.5, 24.5, 21.5, 19.0, 16.5, 14.5, 12.0, 10.0, 8.3, 6.5, 5.5, 4.0 };
            AkimaSplineInterpolation spline200 = new AkimaSplineInterpolation(Fig41CDistances, atten200);
            Fig41CCurveTable[Fig41CHaatList[5]] = spline200;

            double[] atten300 = { 88.0, 83.0, 78.5, 73.7, 69.5, 67.0, 64.5, 63.0, 60.7, 59.5, 58.0, 53.5, 49.5, 45.5, 42.7, 39.0, 36.0, 32.5, 29.5, 27.0, 24.5, 22.0, 19.5, 17.5, 15.5, 14.0, 12.0, 10.0, 8.5 };
            AkimaSplineInterpolation spline300 = new AkimaSplineInterpolation(Fig41CDistances, atten300);
            Fig41CCurveTable[Fig41CHaatList[6]] = spline300;

            double[] atten450 = { 90.3, 86.0, 81.3, 76.5, 72.5, 70.0, 67.7, 66.0, 64.0, 62.5, 61.5, 56.7, 53.5, 49.5, 47.0, 43.3, 40.5, 37.3, 34.7, 32.0, 29.5, 27.5, 25.5, 22.7, 20.7, 18.5, 17.0, 15.5, 14.0 };
            AkimaSplineInterpolation spline450 = new AkimaSplineInterpolation(Fig41CDistances, atten450);
            Fig41CCurveTable[Fig41CHaatList[7]] = spline450;

            double[] atten600 = { 93.5, 89.3, 84.5, 79.5, 75.7, 73.0, 70.5, 69.0, 67.0, 65.3, 64.3, 59.7, 56.3, 53.0, 50.0, 46.3, 43.5, 40.3, 38.0, 35.5, 33.3, 30.5, 28.5, 26.5, 24.5, 22.5, 21.0, 19.5, 18.0 };
            AkimaSplineInterpolation spline600 = new AkimaSplineInterpolation(Fig41CDistances, atten600);
            Fig41CCurveTable[Fig41CHaatList[8]] = spline600;

            double[] atten800 = { 97.3, 92.5, 87.7, 82.5, 78.3, 75.7, 73.0, 71.5, 69.5, 68.5, 67.0, 62.5, 59.5, 56.0, 53.5, 49.5, 46.7, 43.5, 41.0, 38.5, 36.3, 34.0, 32.0, 29.7, 28.5, 26.5, 25.0, 23.5, 22.0 };
            AkimaSplineInterpolation spline800 = new AkimaSplineInterpolation(Fig41CDistances, atten800);
            Fig41CCurveTable[Fig41CHaatList[9]] = spline800;

            double[] atten1000 = { 99.7, 94.5, 90.3, 84.5, 80.3, 78.0, 75.5, 73.5, 71.5, 70.5, 69.0, 64.5, 61.5, 58.0, 55.5, 51.7, 49.5, 46.3, 43.5, 41.0, 38.7, 36.5, 34.7, 32.5, 30.5, 29.0, 27.7, 26.5, 25.0 };
            AkimaSplineInterpolation spline1000 = new AkimaSplineInterpolation(Fig41CDistances, atten1000);
            Fig41CCurveTable[Fig41CHaatList[10]] = spline1000;
        }

        /// <summary>
        /// Hands out the shared static table, not a copy.
        /// </summary>
        public override SortedDictionary<double, AkimaSplineInterpolation> CurveTable
        {
            get { return Fig41CCurveTable; }
        }

        /// <summary>
        /// The same array the caller uses for clamping and the six-curve window, so writing to it
        /// changes those for every caller.
        /// </summary>
        public override double[] HaatList
        {
            get { return Fig41CHaatList; }
        }

        public override double[] DistanceList
        {
            get { return Fig41CDistances; }
        }

    }
}
