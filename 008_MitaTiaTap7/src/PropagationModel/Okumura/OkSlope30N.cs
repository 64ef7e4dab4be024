/*
 * Supplies the steeper of the two negative-slope correction curves. The curve is built once in the
 * static constructor and shared by every instance of the class.
 */
namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Slope parameter: -30 to -10 meters per kilometer
    /// </summary>
    internal class OkSlope30N : OkSlopeBaseClass
    {
        private static readonly Common.Collections.InterpolatableTable SlopeCurveTable;
        private static readonly double[] SlopeSlopes;

        static OkSlope30N()
        {
            SlopeSlopes = new double[] {-20.0, -15.0, -10.0, -5.0, 0.0};
            // Uses the same slope keys as OkSlope10N but with larger magnitudes: -20 maps to -17.0
            // here versus -5.0 there, so choosing this class gives a larger correction.
            var slopeCorrection = new[] {-17.0, -12.5, -8.0, -3.5, 0.0};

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
