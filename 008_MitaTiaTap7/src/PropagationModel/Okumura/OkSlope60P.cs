/*
 * Supplies the positive-slope correction curve. The curve is built once in the static constructor
 * and shared by every instance of the class.
 */
namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Slope parameter: 10 to 30 meters per kilometer
    /// </summary>
    internal class OkSlope60P : OkSlopeBaseClass
    {
        private static readonly Common.Collections.InterpolatableTable SlopeCurveTable;
        private static readonly double[] SlopeSlopes;

        static OkSlope60P()
        {
            SlopeSlopes = new double[] { 0.0, 5.0, 10.0, 15.0, 20.0 };
            // The leading int 0 is promoted, so the array is double[]. Slope 10 maps to 7.3, and
            // the values grow with slope, mirroring the negative curves with the opposite sign.
            var slopeCorrection = new[] { 0, 4.0, 7.3, 9.7, 12.0 };

            var table = new System.Collections.Generic.SortedDictionary<double, double>();
            for (var i = 0; i < SlopeSlopes.Length; i++)
            {
                table[SlopeSlopes[i]] = slopeCorrection[i];
            }
            SlopeCurveTable = new Common.Collections.InterpolatableTable(table);
        }

        public override Common.Collections.InterpolatableTable CurveTable
        {
            get { return SlopeCurveTable; }
        }

        public override double[] SlopeList
        {
            get { return SlopeSlopes; }
        }
    }
}
