/*
 * Holds street correction curves read as a function of distance into the street, one class for
 * each direction. Each static constructor pairs its distance array with a same-length factor array
 * by index. It loads them into a sorted table wrapped in an InterpolatableTable that all instances
 * share. LookupCurveIndex gives the tabulated distance band for a distance, and CurveTable gives
 * interpolated factors.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;

namespace MitaTia.Tap7.PropagationModel.Okumura {
    internal abstract class StreetFigureBaseClass {
        /// <summary>
        /// Returns the index of the largest tabulated distance not above the input, searching from
        /// the end, so DistanceList must be ascending. For example, 25 returns 3 (the 20 entry),
        /// and anything under 5 returns -1.
        /// </summary>
        public int LookupCurveIndex(double distance) {
            int index = -1;
            for(int i = DistanceList.Length - 1; i >= 0; i--) {
                if(distance >= DistanceList[i]) {
                    index = i;
                    break;
                }
            }
            return index;
        }

        public abstract InterpolatableTable CurveTable { get; }
        public abstract double[] DistanceList { get; }
    }

    internal class Figure18Along : StreetFigureBaseClass {
        #region Constructors        

        /// <summary>
        /// Eight distances pair with eight factors. Here the factors fall from 6.82 at 5 to 2.82 at
        /// 100.
        /// </summary>
        static Figure18Along() {
            // distances into street (d)
            AlongDistances = new double[] { 5, 7, 10, 20, 30, 50, 70, 100 };

            // (along street) street factor (K_mr), figure 18
            double[] streetFactors = new double[] { 6.82, 6.23, 6.0, 5.18, 4.73, 3.95, 3.45, 2.82 };

            SortedDictionary<double, double> tmp = new SortedDictionary<double, double>();
            for(int i = 0; i < AlongDistances.Length; i++) {
                tmp[AlongDistances[i]] = streetFactors[i];
            }

            AlongCurveTable = new InterpolatableTable(tmp);
        }
        #endregion

        public override InterpolatableTable CurveTable {
            get { return AlongCurveTable; }
        }

        public override double[] DistanceList {
            get { return AlongDistances; }
        }

        #region Fields
        private static readonly InterpolatableTable AlongCurveTable;
        private static readonly double[] AlongDistances;
        #endregion
    }

    internal class Figure18Across : StreetFigureBaseClass {
        #region Constructors        

        /// <summary>
        /// Uses the same distance axis as Figure18Along, stored in this class's own private static
        /// field of the same name. The factors are all negative and shrink toward zero as distance
        /// grows.
        /// </summary>
        static Figure18Across() {
            // distances into street (d)
            AlongDistances = new double[] { 5, 7, 10, 20, 30, 50, 70, 100 };

            // (across street) street factor (K_mr), figure 18
            double[] streetFactors = new double[] { -4.73, -4.45, -4.09, -3.55, -3.18, -2.73, -2.45, -2.09 };

            SortedDictionary<double, double> tmp = new SortedDictionary<double, double>();
            for(int i = 0; i < AlongDistances.Length; i++) {
                tmp[AlongDistances[i]] = streetFactors[i];
            }

            AcrossCurveTable = new InterpolatableTable(tmp);
        }
        #endregion

        public override InterpolatableTable CurveTable {
            get { return AcrossCurveTable; }
        }

        public override double[] DistanceList {
            get { return AlongDistances; }
        }

        #region Fields
        private static readonly InterpolatableTable AcrossCurveTable;
        private static readonly double[] AlongDistances;
        #endregion
    }
}
