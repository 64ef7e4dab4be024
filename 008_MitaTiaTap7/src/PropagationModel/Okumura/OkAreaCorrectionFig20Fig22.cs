/*
 * Returns a frequency-dependent dB correction for an Okumura area type. The three curve figures
 * are created once in the static constructor. Interpolate_dB picks Figure22Open, Figure22QuasiOpen
 * or Figure20 by area type and reads that table at the frequency through the Log10Interpolate
 * extension.
 */
using MathNet.Numerics.Interpolation.Algorithms;
using MitaTia.Tap7.Common.Math;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal static class OkAreaCorrectionFig20Fig22
    {
        private static readonly Figure20 Fig20;
        private static readonly Figure22Open Fig22Open;
        private static readonly Figure22QuasiOpen Fig22QuasiOpen;


        static OkAreaCorrectionFig20Fig22()
        {
            Fig20 = new Figure20();
            Fig22Open = new Figure22Open();
            Fig22QuasiOpen = new Figure22QuasiOpen();
        }

        public static double Interpolate_dB(double freq_MHz, OkAreaType okArea)
        {
            // Starting at zero means any area type other than Open, QuasiOpen or Suburban gets no
            // correction.
            double Corr_dB = 0;

            if (okArea == OkAreaType.Open)
            {
                Corr_dB = Fig22Open.CurveTable.Log10Interpolate(freq_MHz);
            }
            else if (okArea == OkAreaType.QuasiOpen)
            {
                Corr_dB = Fig22QuasiOpen.CurveTable.Log10Interpolate(freq_MHz);
            }
            else if (okArea == OkAreaType.Suburban)
            {
                Corr_dB = Fig20.CurveTable.Log10Interpolate(freq_MHz);
            }

            return Corr_dB;
        }
    }
}
