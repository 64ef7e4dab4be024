using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Mixed land-sea path correction from Figure 35: the gain over the share of the path that
    /// lies at or below sea level. Curves A hold when the water lies towards the receiver, curves B
    /// when it lies towards the transmitter; the 30 km curves serve paths up to 45 km, the 60 km
    /// curves longer ones.
    /// </summary>
    internal static class OkMixedLandSeaFigure35
    {
        private static readonly OkFigure35_30A Fig35_30A = new OkFigure35_30A();
        private static readonly OkFigure35_30B Fig35_30B = new OkFigure35_30B();
        private static readonly OkFigure35_60A Fig35_60A = new OkFigure35_60A();
        private static readonly OkFigure35_60B Fig35_60B = new OkFigure35_60B();

        public static double Interpolate_dB(IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double pathLength_km, double seaLevelElevation_m)
        {
            var seaPoints = 0;
            var seaDistanceSum_m = 0.0;
            for (var i = 0; i < numPathPointsToUse; i++)
            {
                if (path.Path[i].Point.Elevation_m <= seaLevelElevation_m)
                {
                    seaPoints++;
                    seaDistanceSum_m += path.Path[i].Distance_m;
                }
            }
            if (seaPoints == 0) return 0.0;

            var seaRatio = (double)seaPoints / numPathPointsToUse;
            var waterNearReceiver = seaDistanceSum_m / seaPoints > pathLength_km * 1000.0 / 2.0;

            OkMixedLandSeaBaseClass curve;
            if (pathLength_km <= 45.0)
                curve = waterNearReceiver ? (OkMixedLandSeaBaseClass)Fig35_30A : Fig35_30B;
            else
                curve = waterNearReceiver ? (OkMixedLandSeaBaseClass)Fig35_60A : Fig35_60B;

            return curve.CurveTable.LinearInterpolate(seaRatio);
        }
    }
}
