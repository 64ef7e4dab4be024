/*
 * Holds one family of digitised curves as spline interpolators. For each of eleven HAAT values
 * from 30 to 1000 m, a dB curve sampled at 29 path distances from 1 to 100 km is fitted with an
 * Akima spline in the static constructor. The table, HAAT list and distance list live in static
 * fields, so every instance shares them through the three overridden properties.
 * OkBasicMedianFieldFigure41.Interpolate_dB uses this figure for frequencies from 300 MHz up to,
 * but not including, 675 MHz.
 */
using System.Collections.Generic;
using MathNet.Numerics.Interpolation.Algorithms;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal class Figure41B : Figure41BaseClass
    {
        /// <summary>
        /// Maps each HAAT in Fig41BHaatList to its distance spline. Callers look curves up with
        /// CurveTable[HaatList[i]], so every list entry must match a key here exactly.
        /// </summary>
        private static readonly SortedDictionary<double, AkimaSplineInterpolation> Fig41BCurveTable;

        /// <summary>
        /// Ascending HAAT values. The caller clamps HAAT to the first and last entries and always
        /// takes six consecutive entries, so this list needs at least six.
        /// </summary>
        private static readonly double[] Fig41BHaatList;
        /// <summary>
        /// Ascending distances used as the x-values of all eleven splines. The caller clamps path
        /// length to the first and last entries.
        /// </summary>
        private static readonly double[] Fig41BDistances;

        /// <summary>
        /// The two lists are filled first because each curve's key is read from Fig41BHaatList by
        /// position.
        /// </summary>
        static Figure41B()
        {
            Fig41BHaatList = new[] { 30d, 50d, 70d, 100d, 150d, 200d, 300d, 450d, 600d, 800d, 1000d };
            Fig41BDistances = new[] { 1, 1.5, 2d, 3d, 4d, 5d, 6d, 7d, 8d, 9d, 10d, 15d, 20d, 25d, 30d, 35d, 40d, 45d, 50d, 55d, 60d, 65d, 70d, 75d, 80d, 85d, 90d, 95d, 100d };

            Fig41BCurveTable = new SortedDictionary<double, AkimaSplineInterpolation>();

            // Each dB array pairs one-to-one with Fig41BDistances, so it needs 29 values. For
            // example, the 30 m curve passes through 41.0 at 10 km, its eleventh entry.
            double[] atten30 = { 75.7, 69.7, 65.5, 59.5, 55.0, 51.5, 49.5, 46.5, 44.5, 42.7, 41.0, 35.3, 30.5, 26.3, 22.5, 18.5, 15.0, 12.3, 9.0, 6.3, 4.5, 2.5, 0.3, -1.0, -2.3, -3.5, -4.3, -5.0, -9.0 };
            AkimaSplineInterpolation spline30 = new AkimaSplineInterpolation(Fig41BDistances, atten30);
            // Keys are taken from the HAAT list by index, so index 0 must be the height atten30
            // belongs to. Reordering the list alone would attach curves to the wrong heights.
            Fig41BCurveTable[Fig41BHaatList[0]] = spline30;

            double[] atten50 = { 78.7, 73.0, 68.5, 62.5, 58.3, 54.5, 52.3, 50.0, 48.5, 46.3, 44.0, 39.3, 34.7, 30.3, 26.5, 22.5, 19.3, 16.0, 13.0, 10.0, 7.7, 5.7, 4.0, 2.5, 1.0, -0.3, -1.3, -2.0, -3.0 };
            AkimaSplineInterpolation spline50 = new AkimaSplineInterpolation(Fig41BDistances, atten50);
            Fig41BCurveTable[Fig41BHaatList[1]] = spline50;

            double[] atten70 = { 81.5, 75.3, 71.0, 65.5, 61.3, 58.0, 55.5, 53.3, 51.7, 50.0, 48.3, 42.3, 38.3, 34.3, 30.5, 26.3, 23.0, 19.5, 16.5, 13.7, 11.5, 9.0, 6.7, 5.3, 3.5, 2.3, 1.0, 0.0, -1.0 };
            AkimaSplineInterpolation spline70 = new AkimaSplineInterpolation(Fig41BDistances, atten70);
            Fig41BCurveTable[Fig41BHaatList[2]] = spline70;

            double[] atten100 = { 83.0, 76.3, 73.3, 68.0, 64.0, 61.0, 59.0, 56.3, 54.7, 53.0, 51.7, 46.0, 41.7, 38.0, 34.5, 30.3, 26.7, 23.7, 20.5, 17.5, 15.0, 12.7, 10.5, 9.0, 6.3, 5.5, 4.3, 3.0, 2.0 };
            AkimaSplineInterpolation spline100 = new AkimaSplineInterpolation(Fig41BDistances, atten100);
            Fig41BCurveTable[Fig41BHaatList[3]] = spline100;

            double[] atten150 = { 84.5, 79.5, 75.3, 70.0, 66.3, 63.3, 61.3, 59.0, 57.5, 56.0, 54.3, 49.3, 45.0, 41.0, 37.7, 34.0, 30.3, 27.0, 24.3, 21.5, 18.7, 16.3, 14.3, 12.5, 10.0, 8.5, 7.0, 5.5, 4.5 };
            AkimaSplineInterpolation spline150 = new AkimaSplineInterpolation(Fig41BDistances, atten150);
            Fig41BCurveTable[Fig41BHaatList[4]] = spline150;

            double[] atten200 = { 86.5, 82.2, 78.0, 73.0, 68.5, 66.0, 64.0, 61.5, 60.0, 58.3, 57.0, 51.5, 48.0, 44.0, 40.5, 36.5, 33.7, 30.3, 26.7, 24.0, 21.5, 19.3, 17.0, 15.5, 13.5, 11.5, 10.0, 8.5, 7.5 };
            AkimaSplineInterpolation spline200 = new AkimaSplineInterpolation(Fig41BDistances, atten200);
            Fig41BCurveTable[Fig41BHaatList[5]] = spline200;

            double[] atten300 = { 90.0, 85.0, 81.3, 76.0, 72.3, 69.0, 67.3, 65.0, 63.5, 62.0, 60.5, 55.7, 51.7, 48.3, 45.0, 41.0, 38.3, 35.0, 32.0, 29.0, 26.5, 24.3, 22.3, 20.3, 18.0, 16.3, 14.5, 13.3, 12.0 };
            AkimaSplineInterpolation spline300 = new AkimaSplineInterpolation(Fig41BDistances, atten300);
            Fig41BCurveTable[Fig41BHaatList[6]] = spline300;

            double[] atten450 = { 93.5, 88.5, 84.3, 79.5, 75.7, 73.0, 70.5, 68.5, 67, 65.5, 64.3, 59.5, 55.5, 52.0, 49.0, 45.3, 42.3, 39.7, 36.7, 34.5, 32.0, 29.7, 27.5, 25.7, 23.7, 21.7, 20.3, 18.5, 17.5 };
            AkimaSplineInterpolation spline450 = new AkimaSplineInterpolation(Fig41BDistances, atten450);
            Fig41BCurveTable[Fig41BHaatList[7]] = spline450;

            double[] atten600 = { 96.5, 91.5, 87.7, 82.7, 79.0, 76.0, 74.3, 72.0, 70.3, 68.7, 67.5, 63.0, 59.5, 55.7, 53.0, 49.5, 46.5, 43.5, 40.5, 38.0, 35.7, 33.5, 31.5, 29.5, 27.5, 25.5, 24.0, 22.5, 21.5 };
            AkimaSplineInterpolation spline600 = new AkimaSplineInterpolation(Fig41BDistances, atten600);
            Fig41BCurveTable[Fig41BHaatList[8]] = spline600;

            double[] atten800 = { 99.5, 94.5, 90.5, 85.0, 81.3, 78.3, 76.0, 74.3, 72.5, 70.7, 69.5, 65.0, 61.5, 58.3, 55.5, 52.0, 49.5, 46.5, 43.7, 41.0, 39.0, 37.0, 35.0, 33.0, 31.3, 29.3, 27.7, 26.0, 24.5 };
            AkimaSplineInterpolation spline800 = new AkimaSplineInterpolation(Fig41BDistances, atten800);
            Fig41BCurveTable[Fig41BHaatList[9]] = spline800;

            double[] atten1000 = { 102.0, 96.5, 92.5, 87.5, 83.5, 80.3, 78.3, 76.3, 74.7, 73.5, 72.0, 66.3, 63.7, 60.3, 57.5, 54.3, 52.0, 49.0, 46.3, 43.7, 41.5, 39.5, 37.7, 36.3, 34.3, 32.5, 31.3, 29.7, 29.3 };
            AkimaSplineInterpolation spline1000 = new AkimaSplineInterpolation(Fig41BDistances, atten1000);
            Fig41BCurveTable[Fig41BHaatList[10]] = spline1000;
        }

        /// <summary>
        /// Returns the static dictionary itself, so anything changed through it affects every
        /// Figure41B.
        /// </summary>
        public override SortedDictionary<double, AkimaSplineInterpolation> CurveTable
        {
            get { return Fig41BCurveTable; }
        }

        /// <summary>
        /// Returns the shared static array. Writing to it would shift the clamping range and curve
        /// window for every caller.
        /// </summary>
        public override double[] HaatList
        {
            get { return Fig41BHaatList; }
        }

        public override double[] DistanceList
        {
            get { return Fig41BDistances; }
        }

    }
}
