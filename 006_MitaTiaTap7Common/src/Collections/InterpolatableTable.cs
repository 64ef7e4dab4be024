using System.Collections.Generic;

using MitaTia.Tap7.Common.Math;

namespace MitaTia.Tap7.Common.Collections {
    //------------------------------------------------------------------------------------------/
    // Class:
    //		InterpolatableTable
    //
    // Description:
    //		A Table of (x, y) points that interpolates y between its keys, linearly in x or
    //		linearly in log10(x) (curves read from log-scaled figures). Outside the keys the
    //		first or last value is returned.
    //
    //------------------------------------------------------------------------------------------/
    public class InterpolatableTable : Table<double, double> {
        public InterpolatableTable(SortedDictionary<double, double> dictionary) : base(dictionary) {
        }

        public double LinearInterpolate(double x) {
            return Interpolate(x, false);
        }

        /// <summary>Keys and x must be positive.</summary>
        public double Log10Interpolate(double x) {
            return Interpolate(x, true);
        }

        private double Interpolate(double x, bool log10) {
            if (x <= Key(0)) return Value(0);
            if (x >= LastKey) return LastValue;
            int i = FindLowerTableEntry(x);
            double x1 = Key(i), x2 = Key(i + 1);
            if (log10) {
                x1 = System.Math.Log10(x1);
                x2 = System.Math.Log10(x2);
                x = System.Math.Log10(x);
            }
            return LinearInterpolator.Interpolate(x1, Value(i), x2, Value(i + 1), x);
        }
    }
}
