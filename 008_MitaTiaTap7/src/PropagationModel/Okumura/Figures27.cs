/*
 * Holds a family of correction curves over height, one curve per tabulated frequency. The static
 * constructor builds one Akima spline per frequency over the shared height axis 3–10 and stores it
 * in a SortedDictionary keyed by frequency. A caller picks a curve through LookupCurveIndex
 * against FrequencyList and the dictionary. It then evaluates that curve's spline at a height
 * inside the range of HeightList.
 */
using System.Collections.Generic;
using MathNet.Numerics.Interpolation.Algorithms;

namespace MitaTia.Tap7.PropagationModel.Okumura {
    internal abstract class Figure27BaseClass {
        /// <summary>
        /// Returns the index of the largest tabulated frequency not above the input, so
        /// FrequencyList must be ascending. For example, 500 gives 2 (the 400 curve), and anything
        /// under 100 gives -1.
        /// </summary>
        public int LookupCurveIndex(double frequency) {
            int index = -1;
            for(int i = FrequencyList.Length - 1; i >= 0; i--) {
                if(frequency >= FrequencyList[i]) {
                    index = i;
                    break;
                }
            }
            return index;
        }

        /// <summary>
        /// One spline for each entry of FrequencyList, keyed by that frequency value.
        /// </summary>
        public abstract SortedDictionary<double, AkimaSplineInterpolation> CurveTable { get; }
        public abstract double[] HeightList { get; }
        public abstract double[] FrequencyList { get; }
    }

    internal class Figure27Medium : Figure27BaseClass {
        /// <summary>
        /// MediumHeightList must be assigned before any spline is built, because every spline uses
        /// it as its x values. Each adjustment array must hold eight values, one per height.
        /// </summary>
        static Figure27Medium() {
            // these are the xs
            MediumHeightList = new double[] { 3, 4, 5, 6, 7, 8, 9, 10 };

            // these are the tables
            MediumFrequencies = new double[] { 100, 200, 400, 700, 1000, 2000 };
            MediumCurveTable = new SortedDictionary<double, AkimaSplineInterpolation>();

            // the math library doesn't like zero crossings, so they are set to some really small number. 
            double[] medAdj100 = new double[] { 0.00, 1.30, 2.50, 4.00, 6.00, 7.80, 9.60, 11.00 };
            AkimaSplineInterpolation splineMed100 = new AkimaSplineInterpolation(MediumHeightList, medAdj100);
            // The frequency at position i of MediumFrequencies keys the i-th spline, so the order
            // of the blocks below must match that array.
            MediumCurveTable[MediumFrequencies[0]] = splineMed100;

            double[] medAdj200 = new double[] { 0.01, 1.40, 3.30, 5.80, 8.00, 9.80, 11.60, 13.00 };
            AkimaSplineInterpolation splineMed200 = new AkimaSplineInterpolation(MediumHeightList, medAdj200);
            MediumCurveTable[MediumFrequencies[1]] = splineMed200;

            double[] medAdj400 = new double[] { 0.02, 1.60, 4.20, 6.90, 9.40, 11.50, 13.70, 15.30 };
            AkimaSplineInterpolation splineMed400 = new AkimaSplineInterpolation(MediumHeightList, medAdj400);
            MediumCurveTable[MediumFrequencies[2]] = splineMed400;

            double[] medAdj700 = new double[] { 0.03, 1.90, 4.50, 7.60, 10.40, 12.70, 15.00, 16.60 };
            AkimaSplineInterpolation splineMed700 = new AkimaSplineInterpolation(MediumHeightList, medAdj700);
            MediumCurveTable[MediumFrequencies[3]] = splineMed700;

            double[] medAdj1000 = new double[] { 0.04, 1.91, 4.70, 8.10, 11.10, 13.60, 16.10, 17.80 };
            AkimaSplineInterpolation splineMed1000 = new AkimaSplineInterpolation(MediumHeightList, medAdj1000);
            MediumCurveTable[MediumFrequencies[4]] = splineMed1000;

            double[] medAdj2000 = new double[] { 0.05, 1.92, 5.20, 8.70, 12.00, 14.50, 17.10, 19.00 };
            AkimaSplineInterpolation splineMed2000 = new AkimaSplineInterpolation(MediumHeightList, medAdj2000);
            MediumCurveTable[MediumFrequencies[5]] = splineMed2000;
        }

        public override SortedDictionary<double, AkimaSplineInterpolation> CurveTable {
            get { return MediumCurveTable; }
        }

        public override double[] HeightList {
            get { return MediumHeightList; }
        }

        public override double[] FrequencyList {
            get { return MediumFrequencies; }
        }

        #region Fields
        private static readonly double[] MediumHeightList;
        private static readonly double[] MediumFrequencies;

        private static readonly SortedDictionary<double, AkimaSplineInterpolation> MediumCurveTable;
        #endregion
    }
}
