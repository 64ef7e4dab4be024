using MathNet.Numerics.Distributions;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Location variability from Figure 39: the standard deviation in dB over frequency (urban
    /// curve for large and medium cities, suburban curve otherwise) times the normal deviate of the
    /// percentage of locations, so 50 % gives 0 dB and 90 % about -1.28 standard deviations.
    /// </summary>
    internal static class OkPercentOfLocationsFigure39
    {
        private static readonly Figure39U Fig39U = new Figure39U();
        private static readonly Figure39S Fig39S = new Figure39S();

        public static double Interpolate_dB(double freq_MHz, OkAreaType area, double locationPercentage)
        {
            Figure39BaseClass figure = Fig39S;
            if (area == OkAreaType.UrbanLarge || area == OkAreaType.UrbanMedium)
                figure = Fig39U;

            var sigma_dB = figure.CurveTable.LinearInterpolate(freq_MHz);
            var fraction = System.Math.Min(System.Math.Max(locationPercentage / 100.0, 0.01), 0.99);
            return sigma_dB * Normal.InvCDF(0.0, 1.0, 1.0 - fraction);
        }
    }
}
