/*
 * Supplies a fixed slope-to-correction curve for the path slope adjustment. The curve is built
 * once in the static constructor and shared by every instance.
 */
namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Slope parameter: -10 to -30 meters per kilometer
    /// </summary>
    internal class OkSlope10N : OkSlopeBaseClass
    {
        private static readonly Common.Collections.InterpolatableTable SlopeCurveTable;
        private static readonly double[] SlopeSlopes;

        static OkSlope10N()
        {
            SlopeSlopes = new double[] {-20.0, -15.0, -10.0, -5.0, 0.0};
            // Each value is paired by index with SlopeSlopes: slope -10 maps to -2.3, and the
            // curve rises to 0 at slope 0. Both arrays must stay the same length.
            var slopeCorrection = new[] {-5.0, -3.5, -2.3, -1.0, 0.0};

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
