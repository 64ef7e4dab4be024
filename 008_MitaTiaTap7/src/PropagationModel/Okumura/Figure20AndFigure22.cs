/*
 * Holds tabulated base curves, one set per class, each read as a function of frequency. Each
 * subclass's static constructor pairs its frequency array with a same-length array of base values
 * by index. It loads them into a SortedDictionary and wraps that in an InterpolatableTable, so the
 * data is built once per type and shared by all instances. Callers use LookupCurveIndex to find
 * which tabulated frequency band an input falls in, and CurveTable to read interpolated values.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;

namespace MitaTia.Tap7.PropagationModel.Okumura {
    internal abstract class AreaTypeFigureBaseClass {
        /// <summary>
        /// Scans FrequencyList from the top down and returns the index of the largest tabulated
        /// frequency not above the input, so FrequencyList must be ascending. For example, 450 in
        /// Figure20 returns 4 (the 400 entry), and 5000 returns the last index. An input below the
        /// first entry, such as 50, or NaN returns -1.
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
        /// Interpolated base value against frequency, built from the same points as FrequencyList.
        /// </summary>
        public abstract InterpolatableTable CurveTable { get; }
        public abstract double[] FrequencyList { get; }
    }

    internal class Figure20 : AreaTypeFigureBaseClass {

        #region Constructors
        /// <summary>
        /// Index i of the frequency array goes with index i of the base array, so both must keep
        /// the same length (14 here). If a frequency were repeated, its later value would overwrite
        /// the earlier one in the dictionary.
        /// </summary>
        static Figure20() {
            // frequency list
            AreaFrequencies = new double[] { 100, 150, 200, 300, 400, 500, 600, 700, 800, 900, 1000, 1500, 2000, 3000 };
            double[] areaBases = new double[] { 6.0, 6.63, 7.06, 7.75, 8.28, 8.61, 9.0, 9.38, 9.63, 9.95, 10.19, 11.5, 12.44, 14.0 };

            // Keys come out in ascending order whatever the order they are inserted in.
            SortedDictionary<double, double> curveData = new SortedDictionary<double, double>();
            for(int i = 0; i < AreaFrequencies.Length; i++) {
                curveData[AreaFrequencies[i]] = areaBases[i];
            }
            AreaCurveTable = new InterpolatableTable(curveData);
        }
        #endregion

        public override InterpolatableTable CurveTable {
            get { return AreaCurveTable; }
        }

        public override double[] FrequencyList {
            get { return AreaFrequencies; }
        }

        private static readonly InterpolatableTable AreaCurveTable;
        private static readonly double[] AreaFrequencies;
    }

    /// <summary>
    /// Same scheme as Figure20 with its own values, but this list has 13 frequencies and stops at
    /// 2000.
    /// </summary>
    internal class Figure22Open : AreaTypeFigureBaseClass {

        #region Constructors
        static Figure22Open() {
            // frequency list
            OpenFrequencies = new double[] { 100, 150, 200, 300, 400, 500, 600, 700, 800, 900, 1000, 1500, 2000 };
            double[] openRuralBases = new double[] { 23.33, 23.78, 24.22, 25.06, 25.78, 26.56, 27.17, 27.83, 28.33, 28.83, 29.22, 31.15, 32.5 };

            SortedDictionary<double, double> curveData = new SortedDictionary<double, double>();
            for(int i = 0; i < OpenFrequencies.Length; i++) {
                curveData[OpenFrequencies[i]] = openRuralBases[i];
            }
            OpenCurveTable = new InterpolatableTable(curveData);
        }
        #endregion

        public override InterpolatableTable CurveTable {
            get { return OpenCurveTable; }
        }

        public override double[] FrequencyList {
            get { return OpenFrequencies; }
        }

        private static readonly InterpolatableTable OpenCurveTable;
        private static readonly double[] OpenFrequencies;
    }

    /// <summary>
    /// Same frequency axis as Figure22Open (13 points up to 2000) with a separate, lower set of
    /// base values.
    /// </summary>
    internal class Figure22QuasiOpen : AreaTypeFigureBaseClass {

        #region Constructors
        static Figure22QuasiOpen() {
            // frequency list
            QuasiOpenFrequencies = new double[] { 100, 150, 200, 300, 400, 500, 600, 700, 800, 900, 1000, 1500, 2000 };
            double[] quasiOpenBases = new double[] { 18.44, 18.72, 19.22, 20.0, 20.75, 21.5, 22.06, 22.83, 23.28, 23.78, 24.3, 26.17, 27.56 };

            SortedDictionary<double, double> curveData = new SortedDictionary<double, double>();
            for(int i = 0; i < QuasiOpenFrequencies.Length; i++) {
                curveData[QuasiOpenFrequencies[i]] = quasiOpenBases[i];
            }
            QuasiOpenCurveTable = new InterpolatableTable(curveData);
        }
        #endregion

        public override InterpolatableTable CurveTable {
            get { return QuasiOpenCurveTable; }
        }

        public override double[] FrequencyList {
            get { return QuasiOpenFrequencies; }
        }

        // tables used for figure 22
        private static readonly InterpolatableTable QuasiOpenCurveTable;
        private static readonly double[] QuasiOpenFrequencies;
    }

}
