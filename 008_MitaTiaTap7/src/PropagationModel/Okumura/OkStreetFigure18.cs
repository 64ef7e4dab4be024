using System.Diagnostics.Contracts;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Estimate correction factor due to type of terrain and climate conditions (see text for values of N; typically, k= 1 and N= 2) (Okumura Figure 18)
    /// </summary>
    internal static class OkStreetFigure18
    {
        private static readonly Figure18Along Fig18Along;
        private static readonly Figure18Across Fig18Across;

        static OkStreetFigure18()
        {
            Fig18Along = new Figure18Along();
            Fig18Across = new Figure18Across();
        }

        /// <summary>
        /// Returns 0 dB for any street type other than AlongPath or AcrossPath, so Free and any new
        /// enum value add no correction.
        /// </summary>
        public static double Interpolate_dB(double pathlength_km, OkStreetType okStreet)
        {
            var streetAdjust = 0.0;
            if (okStreet == OkStreetType.AlongPath)
            {
                // Interpolation uses the base-10 log of path length, so pathlength_km must be
                // positive for a meaningful result.
                streetAdjust = Fig18Along.CurveTable.Log10Interpolate(pathlength_km);
            }
            else if (okStreet == OkStreetType.AcrossPath)
            {
                streetAdjust = Fig18Across.CurveTable.Log10Interpolate(pathlength_km);
            }
            return streetAdjust;
        }
    }
}
