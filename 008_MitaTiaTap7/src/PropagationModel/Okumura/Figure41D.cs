/*
 * Stores one family of digitised curves as Akima splines. Each of eleven HAAT values from 30 to
 * 1000 m has a dB curve sampled at 29 distances between 1 and 100 km. All are built once in the
 * static constructor and shared by every instance through the overridden CurveTable, HaatList and
 * DistanceList properties. OkBasicMedianFieldFigure41.Interpolate_dB falls through to this figure
 * for frequencies of 1200 MHz and above. It then clamps to these lists and interpolates first
 * along distance, then across six HAAT curves.
 */
using System.Collections.Generic;
using MathNet.Numerics.Interpolation.Algorithms;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal class Figure41D : Figure41BaseClass
    {
        /// <summary>
        /// Each key is a HAAT from Fig41DHaatList. The caller indexes by those exact values, so
        /// keys and list must agree.
        /// </summary>
        private static readonly SortedDictionary<double, AkimaSplineInterpolation> Fig41DCurveTable;

        /// <summary>
        /// Ascending HAAT list with at least six entries, as the caller always reads six
        /// consecutive curves.
        /// </summary>
        private static readonly double[] Fig41DHaatList;
        /// <summary>
        /// Common x-axis for all eleven splines. The caller clamps distance into its first and last
        /// entries.
        /// </summary>
        private static readonly double[] Fig41DDistances;

        static Figure41D()
        {
            Fig41DHaatList = new[] { 30d, 50d, 70d, 100d, 150d, 200d, 300d, 450d, 600d, 800d, 1000d };
            Fig41DDistances = new[] { 1, 1.5, 2d, 3d, 4d, 5d, 6d, 7d, 8d, 9d, 10d, 15d, 20d, 25d, 30d, 35d, 40d, 45d, 50d, 55d, 60d, 65d, 70d, 75d, 80d, 85d, 90d, 95d, 100d };

            // Filled only in this constructor, after both lists exist.
            Fig41DCurveTable = new SortedDictionary<double, AkimaSplineInterpolation>();

            // Each array needs exactly one dB value per entry of Fig41DDistances. For example, the
            // 1000 m curve further down ends at 20.0 at 100 km, the last knot.
            double[] atten30 = { 71.0, 65.3, 60.0, 54.3, 49.7, 46.0, 43.5, 41.0, 39.0, 37.0, 35.5, 29.5, 24.5, 20.3, 16.3, 12.0, 8.7, 5.5, 2.7, 0.0, -1.7, -3.7, -5.7, -7.5, -8.5, -10.0, -10.5, -11.5, -12.0 };
            AkimaSplineInterpolation spline30 = new AkimaSplineInterpolation(Fig41DDistances, atten30);
            // Position in the HAAT list decides which height a curve is stored under, so arrays
            // and list must stay in the same order.
            Fig41DCurveTable[Fig41DHaatList[0]] = spline30;

            double[] atten50 = { 73.5, 68.0, 63.0, 57.5, 53.0, 49.7, 47.3, 44.7, 42.7, 40.7, 39.0, 33.5, 28.7, 24.7, 20.5, 16.7, 13.5, 9.5, 7.0, 3.5, 1.7, 0.0, -2.0, -3.7, -5.0, -6.7, -7.5, -8.7, -9.5 };
            AkimaSplineInterpolation spline50 = new AkimaSplineInterpolation(Fig41DDistances, atten50);
            Fig41DCurveTable[Fig41DHaatList[1]] = spline50;

            double[] atten70 = { 76.0, 70.5, 65.5, 59.7, 55.5, 52.5, 50.0, 47.7, 45.5, 44.0, 42.0, 36.5, 32.3, 28.3, 24.0, 20.0, 16.7, 13.5, 10.3, 7.3, 5.0, 2.7, 0.7, -1.0, -2.5, -4.0, -5.3, -6.3, -7.0 };
            AkimaSplineInterpolation spline70 = new AkimaSplineInterpolation(Fig41DDistances, atten70);
            Fig41DCurveTable[Fig41DHaatList[2]] = spline70;

            double[] atten100 = { 78.0, 73.0, 68.3, 62.7, 58.5, 55.5, 53.0, 50.7, 49.5, 47.5, 45.5, 40.0, 35.5, 31.7, 28.0, 23.7, 20.3, 17.5, 14.5, 10.7, 8.7, 6.7, 4.3, 2.3, 0.7, -1.0, -2.3, -3.5, -4.5 };
            AkimaSplineInterpolation spline100 = new AkimaSplineInterpolation(Fig41DDistances, atten100);
            Fig41DCurveTable[Fig41DHaatList[3]] = spline100;

            double[] atten150 = { 80.0, 75.0, 70.5, 65.5, 61.5, 58.3, 56.0, 54.0, 52.3, 50.5, 49.0, 44.3, 39.5, 35.7, 31.7, 28.0, 24.3, 20.7, 17.5, 14.7, 12.3, 10.0, 7.5, 5.3, 3.0, 1.0, 0.0, -1.5, -2.3 };
            AkimaSplineInterpolation spline150 = new AkimaSplineInterpolation(Fig41DDistances, atten150);
            Fig41DCurveTable[Fig41DHaatList[4]] = spline150;

            double[] atten200 = { 82.0, 77.3, 73.0, 67.7, 64.0, 61.0, 58.7, 56.7, 55.3, 53.5, 51.5, 46.5, 42.5, 38.5, 35.0, 31.5, 28.0, 24.5, 21.5, 18.3, 16.0, 13.5, 10.7, 8.3, 6.5, 4.0, 2.3, 0.7, -0.3 };
            AkimaSplineInterpolation spline200 = new AkimaSplineInterpolation(Fig41DDistances, atten200);
            Fig41DCurveTable[Fig41DHaatList[5]] = spline200;

            double[] atten300 = { 85.0, 80.5, 76.5, 71.5, 67.5, 64.5, 62.3, 60.3, 58.5, 56.7, 55.3, 50.5, 46.3, 42.5, 39.0, 35.5, 32.3, 29.0, 25.5, 22.5, 20.3, 18.3, 16.0, 13.5, 11.3, 9.0, 7.5, 6.0, 4.3 };
            AkimaSplineInterpolation spline300 = new AkimaSplineInterpolation(Fig41DDistances, atten300);
            Fig41DCurveTable[Fig41DHaatList[6]] = spline300;

            double[] atten450 = { 89.0, 84.0, 79.5, 74.7, 70.5, 67.7, 65.5, 63.5, 62.0, 60.3, 58.7, 54.5, 50.3, 47.0, 43.5, 39.7, 36.7, 34.0, 30.7, 27.5, 25.3, 23.0, 20.5, 18.7, 16.5, 14.5, 12.7, 11.0, 10.0 };
            AkimaSplineInterpolation spline450 = new AkimaSplineInterpolation(Fig41DDistances, atten450);
            Fig41DCurveTable[Fig41DHaatList[7]] = spline450;

            double[] atten600 = { 91.3, 86.5, 81.5, 77.0, 73.3, 70.0, 68.0, 66.0, 64.3, 62.7, 61.3, 56.7, 52.7, 49.5, 46.0, 42.7, 39.5, 36.5, 34.0, 31.3, 29.3, 26.7, 24.5, 22.3, 20.5, 18.5, 17.0, 15.3, 14.0 };
            AkimaSplineInterpolation spline600 = new AkimaSplineInterpolation(Fig41DDistances, atten600);
            Fig41DCurveTable[Fig41DHaatList[8]] = spline600;

            double[] atten800 = { 94.7, 89.5, 84.7, 79.5, 76.0, 73.0, 70.5, 68.5, 67.0, 65.5, 64.0, 59.5, 55.7, 52.5, 49.5, 46.0, 43.3, 40.0, 37.3, 34.7, 33.0, 30.7, 28.7, 26.3, 24.5, 22.5, 20.7, 19.3, 18.0 };
            AkimaSplineInterpolation spline800 = new AkimaSplineInterpolation(Fig41DDistances, atten800);
            Fig41DCurveTable[Fig41DHaatList[9]] = spline800;

            double[] atten1000 = { 97.5, 92.0, 87.5, 82.3, 78.3, 75.3, 73.0, 70.7, 69.3, 67.7, 66.0, 62.0, 58.3, 55.0, 51.5, 48.5, 45.5, 42.7, 40.0, 37.5, 35.3, 33.5, 31.3, 29.3, 27.3, 25.0, 23.5, 21.0, 20.0 };
            AkimaSplineInterpolation spline1000 = new AkimaSplineInterpolation(Fig41DDistances, atten1000);
            Fig41DCurveTable[Fig41DHaatList[10]] = spline1000;
        }

        /// <summary>
        /// Returns the static dictionary directly, so it is shared state.
        /// </summary>
        public override SortedDictionary<double, AkimaSplineInterpolation> CurveTable
        {
            get { return Fig41DCurveTable; }
        }

        public override double[] HaatList
        {
            get { return Fig41DHaatList; }
        }

        /// <summary>
        /// Returns the static distance array. Altering it would change the clamp bounds used for
        /// every lookup.
        /// </summary>
        public override double[] DistanceList
        {
            get { return Fig41DDistances; }
        }

    }
}
