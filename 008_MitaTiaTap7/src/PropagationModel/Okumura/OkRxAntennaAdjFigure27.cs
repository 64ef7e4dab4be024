using MitaTia.Tap7.Common.Math;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Receiver antenna height gain (K1) from Figure 27, relative to a 3 m antenna: the large or
    /// medium city curves from 3 to 10 m, the low-antenna curves from 1 to 3 m. Heights and
    /// frequencies outside a curve set take its edge values; between two curves the gain is
    /// interpolated linearly in frequency.
    /// </summary>
    internal static class OkRxAntennaAdjFigure27
    {
        private static readonly Figure27Large Fig27Large = new Figure27Large();
        private static readonly Figure27Medium Fig27Medium = new Figure27Medium();
        private static readonly Figure27Small Fig27Small = new Figure27Small();

        public static double Interpolate_dB(double freq_MHz, double rxAntennaHeightAgl_m, OkAreaType area)
        {
            if (rxAntennaHeightAgl_m < Fig27Small.HeightList[Fig27Small.HeightList.Length - 1])
            {
                return Interpolate(Fig27Small, freq_MHz, rxAntennaHeightAgl_m);
            }
            // The large city curves are keyed by the negated frequency: a curve holds from its own
            // frequency up to the next one.
            return area == OkAreaType.UrbanLarge
                ? Interpolate(Fig27Large, -freq_MHz, rxAntennaHeightAgl_m)
                : Interpolate(Fig27Medium, freq_MHz, rxAntennaHeightAgl_m);
        }

        private static double Interpolate(Figure27BaseClass figure, double key, double height_m)
        {
            var keys = figure.FrequencyList;
            var heights = figure.HeightList;
            key = System.Math.Min(System.Math.Max(key, keys[0]), keys[keys.Length - 1]);
            height_m = System.Math.Min(System.Math.Max(height_m, heights[0]), heights[heights.Length - 1]);

            var i = figure.LookupCurveIndex(key);
            var j = System.Math.Min(i + 1, keys.Length - 1);
            return LinearInterpolator.Interpolate(keys[i], figure.CurveTable[keys[i]].Interpolate(height_m),
                                                  keys[j], figure.CurveTable[keys[j]].Interpolate(height_m), key);
        }
    }
}
