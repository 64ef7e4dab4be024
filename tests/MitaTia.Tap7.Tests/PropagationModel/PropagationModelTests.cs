using System;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.PropagationModel.Bullington;
using MitaTia.Tap7.PropagationModel.Egli;
using MitaTia.Tap7.PropagationModel.HataDavidson;
using MitaTia.Tap7.PropagationModel.Itm;
using MitaTia.Tap7.PropagationModel.Okumura;
using MitaTia.Tap7.PropagationModel.RoundedObstacle;
using MitaTia.Tap7.PropagationModel.Shadow;
using Xunit;

namespace MitaTia.Tap7.Tests.Models
{
    /// <summary>
    /// Each model run as a study runs it: InitializeForPath, then Evaluate over a 10 km profile made
    /// here (100 m steps, transmitter at 0 m, receiver at the far end), with parameters set as the
    /// task reader sets them. Expected values are worked by hand from the methods' own formulas.
    /// </summary>
    public class PropagationModelTests
    {
        private const double D = 10000.0, Step = 100.0, K = 4.0 / 3.0, F = 100.0;

        private static Wgs84ConstantAzimuthPath Profile(Func<double, double> elevationAt)
        {
            var path = new Wgs84ConstantAzimuthPath(new Wgs84Point(-80.0, 35.0), 90.0, D, Step);
            foreach (var pt in ((IWgs84ConstantAzimuthPathBasic)path).Path)
                pt.Point.Elevation_m = elevationAt(pt.Distance_m);
            return path;
        }

        private static IPropagationModelResult Run(IPropagationModelParameters parameters, IWgs84ConstantAzimuthPathBasic path,
            double freq_MHz = F, double txAgl_m = 100.0, double rxAgl_m = 100.0, double distance_m = D, int points = 0)
        {
            var model = parameters.CreatePropagationModel();
            var tx = new Transmitter(freq_MHz, 60.0);
            var ai = new AntennaInstallation(txAgl_m, path.StartPt.Point.Elevation_m + txAgl_m, 0, 0, 0, 0, false);
            var freespace = new FreespaceResult {AzElErp_dBm = 60.0, FreespaceField_dBu = 120.0};
            var n = points > 0 ? points : path.Path.Count(p => p.Distance_m <= distance_m + 1e-6);
            model.InitializeForPath(parameters, tx, ai, path, Step);
            return model.Evaluate(parameters, freespace, tx, ai, rxAgl_m, path, n, Step, distance_m);
        }

        /// <summary>Earth bulge d1*d2/(2 k a), a = 6370 km.</summary>
        private static double Bulge(double d) => d * (D - d) / (2.0 * K * 6.37e6);

        /// <summary>First Fresnel radius sqrt(lambda d1 d2 / D) at F.</summary>
        private static double F1(double d) => Math.Sqrt(299792458.0 / (F * 1e6) * d * (D - d) / D);

        /// <summary>Edges whose (bulged) tops clear the level 100 m ray by ratio first Fresnel radii.</summary>
        private static Func<double, double> Ridges(params (double d, double ratio)[] ridges) =>
            x => ridges.Where(r => Math.Abs(r.d - x) < 1).Select(r => 100.0 - r.ratio * F1(r.d) - Bulge(r.d)).DefaultIfEmpty(0.0).First();

        internal static LrPropagationModelParameters Lr() => new LrPropagationModelParameters
        {
            HorizontalPolarization = false, SurfaceRefractivity = 301, SeaLevelRefractivity = 301, EffectiveCurvature = K,
            SoilPermitivity = 15, SoilConductivity = 0.005, ClimateCode = LrClimateCode.ContinentalTemperate,
            VariabilityMode = LrVariabilityMode.Individual, VariabilityModeOptions = LrVariabilityModeOptions.None,
            LocationVariability = 0.5, TimeVariability = 0.5, SituationVariability = 0.5
        };

        internal static double FreespaceLoss_dB(double d) => 32.45 + 20 * Math.Log10(F) + 20 * Math.Log10(d / 1000);

        [Fact]
        public void LongleyRice_FlatPathGivesTheTwoRayPlaneEarthLoss()
        {
            // Beyond the two-ray break point the loss is 40 log d - 20 log(ht hr): 160 - 49.54 dB,
            // of which the model gives what lies beyond the free-space loss.
            var r = Run(Lr(), Profile(_ => 0.0), txAgl_m: 30, rxAgl_m: 10);
            Assert.False(r.IsError);
            Assert.Equal(40 * Math.Log10(D) - 20 * Math.Log10(30 * 10) - FreespaceLoss_dB(D), r.Value, 0);
            Assert.Contains("Line Of Sight", r.GetCsv());
        }

        [Fact]
        public void LongleyRice_RidgeIsDiffractionAndOutOfRangeFrequencyIsAnError()
        {
            var ridge = Profile(d => Math.Max(0, 200 - 0.08 * Math.Abs(d - D / 2)));
            var r = Run(Lr(), ridge, txAgl_m: 30, rxAgl_m: 10);
            Assert.Contains("Single Horizon Diffraction", r.GetCsv());
            Assert.True(r.Value > 10);

            var low = Run(Lr(), ridge, freq_MHz: 10);
            Assert.True(low.IsError);
            Assert.Equal(4, low.ErrorNum);

            // A study point nearer than one step does not call the model.
            var near = Run(Lr(), ridge, distance_m: 50, points: 2);
            Assert.Equal(0.0, near.Value);
        }

        [Fact]
        public void Bullington_KnifeEdgeLossesFollowFigure10()
        {
            // A grazing edge (clearance 0) is -6 dB on Figure 10, an edge half a Fresnel radius into
            // the ray -12 dB.
            var one = Profile(Ridges((5000, 0.0)));
            Assert.Equal(6.0, Run(new BuInflectionPropagationModelParameters {EffectiveCurvature = K}, one).Value, 2);
            Assert.Equal(6.0, Run(new BuFigure12PropagationModelParameters {EffectiveCurvature = K}, one).Value, 2);

            var two = Profile(Ridges((3000, 0.0), (7000, -0.5)));
            Assert.Equal(18.0, Run(new BuMinDistancePropagationModelParameters {EffectiveCurvature = K, MinimumDistance_m = 1000}, two).Value, 2);
            // Obstacles nearer each other than the minimum distance count once, the worst one.
            Assert.Equal(12.0, Run(new BuMinDistancePropagationModelParameters {EffectiveCurvature = K, MinimumDistance_m = 5000}, two).Value, 2);
            Assert.Equal(18.0, Run(new BuObstaclePeaksPropagationModelParameters {EffectiveCurvature = K, MinimumHeight_m = 10}, two).Value, 2);
        }

        [Fact]
        public void BullingtonFigure12_TwoEdgesBecomeOneAtTheHorizonRaysCrossing()
        {
            // Equal edges 21.65 m above the ray at 2.5 and 7.5 km: the horizon rays cross at mid-path
            // 43.3 m above the ray, half the 86.6 m Fresnel radius there, so -12 dB.
            var h = F1(5000) / 4;
            var path = Profile(d => Math.Abs(d - 2500) < 1 || Math.Abs(d - 7500) < 1 ? 100 + h - Bulge(d) : 0.0);
            Assert.Equal(12.0, Run(new BuFigure12PropagationModelParameters {EffectiveCurvature = K}, path).Value, 2);
            Assert.Equal(0.0, Run(new BuFigure12PropagationModelParameters {EffectiveCurvature = K}, Profile(_ => 0.0)).Value, 2);
        }

        [Fact]
        public void Egli_ExcessLossAndReceiverHeightError()
        {
            // 20 log(d / (ht hr)) = 20 log(10000 / (50 * 2)) = 40 dB.
            Assert.Equal(40.0, Run(new EgPropagationModelParameters {EffectiveCurvature = K}, Profile(_ => 0.0), txAgl_m: 50, rxAgl_m: 2).Value, 6);
            var bad = Run(new EgPropagationModelParameters(), Profile(_ => 0.0), rxAgl_m: 0);
            Assert.True(bad.IsError);
            Assert.Equal((int)EgErrorCode.RxAntennaHeight, bad.ErrorNum);
        }

        [Fact]
        public void HataDavidson_SuburbanLossIsHataLessFreeSpace()
        {
            // Hata (small/medium city receiver correction) with the suburban correction and the
            // Davidson term -(f/250) log(1500/f), less free space 32.5 + 20 log f + 20 log d.
            double f = 150, hb = 100, hm = 1.5, d = 10;
            var a = (1.1 * Math.Log10(f) - 0.7) * hm - (1.56 * Math.Log10(f) - 0.8);
            var hata = 69.55 + 26.16 * Math.Log10(f) - 13.82 * Math.Log10(hb) - a + (44.9 - 6.55 * Math.Log10(hb)) * Math.Log10(d);
            var expected = hata - 2 * Math.Pow(Math.Log10(f / 28), 2) - 5.4 - f / 250 * Math.Log10(1500 / f) - (32.5 + 20 * Math.Log10(f) + 20 * Math.Log10(d));
            var p = new HdPropagationModelParameters {EffectiveCurvature = K, CorrectionOption = HdCorrectionOption.Suburban};
            Assert.Equal(expected, Run(p, Profile(_ => 0.0), f, hb, hm).Value, 6);
            Assert.True(Run(p, Profile(_ => 0.0), f, hb, 0).IsError);
            // A medium city takes the same receiver correction, without the suburban one.
            var medium = new HdPropagationModelParameters {EffectiveCurvature = K, CorrectionOption = HdCorrectionOption.UrbanMedium};
            Assert.Equal(expected + 2 * Math.Pow(Math.Log10(f / 28), 2) + 5.4, Run(medium, Profile(_ => 0.0), f, hb, hm).Value, 6);
        }

        private static OkPropagationModelParameters Ok() => new OkPropagationModelParameters
        {
            EffectiveCurvature = K, AreaType = OkAreaType.Undefined, StreetType = OkStreetType.Undefined,
            LocationPercentage = 50, LocationFraction = 0.5, DistanceFromRx_m = 10000
        };

        [Fact]
        public void Okumura_LossIsFreeSpaceFieldLessFigure41FieldAndCorrections()
        {
            // 150 MHz, 100 m above average terrain, 10 km: 52.3 dBu on Figure 41A for 1 kW (60 dBm).
            var flat = Profile(_ => 0.0);
            var r = Run(Ok(), flat, 150, 100, 1.5);
            Assert.True(r.IsValueLoss_dB);
            Assert.Equal(120 - 52.3, r.Value, 6);

            double Delta(Action<OkPropagationModelParameters> set, Wgs84ConstantAzimuthPath path = null)
            {
                var p = Ok();
                set(p);
                return Run(p, path ?? flat, 150, 100, 1.5).Value - Run(Ok(), path ?? flat, 150, 100, 1.5).Value;
            }

            // Open area +23.78 dB at 150 MHz (Figure 22); along the street +6.0 dB at 10 km (Figure 18);
            // 90 % of locations: -1.2816 sigma, sigma 5.35 dB at 150 MHz (Figure 39 urban).
            Assert.Equal(-23.78, Delta(p => p.AreaType = OkAreaType.Open), 6);
            Assert.Equal(-6.0, Delta(p => p.StreetType = OkStreetType.AlongPath), 6);
            Assert.Equal(1.2816 * 5.35, Delta(p => { p.AreaType = OkAreaType.UrbanMedium; p.PercentOfLocations = true; p.LocationPercentage = 90; })
                                        - Delta(p => p.AreaType = OkAreaType.UrbanMedium), 2);
            // Ground rising 10 m/km towards the receiver: +7.3 dB (slope curve); half the path at sea
            // level near the receiver on a 10 km path (50 of 101 points): curve 30A, 6.3 dB at 0.4 and 7.5 at 0.5.
            Assert.Equal(-7.3, Delta(p => p.AveragePathSlope = true, Profile(d => 10 + d / 100.0)), 6);
            Assert.Equal(-(6.3 + 12 * (50.0 / 101 - 0.4)), Delta(p => { p.MixedLandSea = true; p.SeaLevelElevation_m = 0; }, Profile(d => d <= D / 2 ? 20 : 0)), 6);
            // Rolling hills 0 to 100 m: interdecile range about 95 m, about -10 dB at 453 MHz and below (Figure 28).
            Assert.InRange(Delta(p => p.RollingHills = true, Profile(d => 50 + 50 * Math.Sin(d / 500.0))), 7.0, 11.0);
        }

        [Fact]
        public void RoundedObstacle_ModesCombineDiffractionAndScatter()
        {
            var ridge = Profile(d => Math.Max(0, 300 - 0.2 * Math.Abs(d - D / 2)));
            double Loss(RoLossMode mode) => Run(new RoPropagationModelParameters {EffectiveCurvature = K, LossMode = mode, ObstacleResolution_m = 1.524}, ridge, txAgl_m: 30, rxAgl_m: 10).Value;
            double diff = Loss(RoLossMode.Diffraction), scat = Loss(RoLossMode.Scatter);
            Assert.InRange(diff, 6.0, 200.0);
            Assert.Equal(Math.Min(diff, scat), Loss(RoLossMode.Minimum), 9);
            Assert.Equal(Math.Max(diff, scat), Loss(RoLossMode.Maximum), 9);
            Assert.Equal(Math.Abs(diff - scat) > 15 ? Math.Min(diff, scat) : Loss(RoLossMode.TapDefault), Loss(RoLossMode.TapDefault), 9);
            Assert.Equal(0.0, Run(new RoPropagationModelParameters {EffectiveCurvature = K, LossMode = RoLossMode.Diffraction}, Profile(_ => 0.0)).Value, 9);
            // Three points whose middle peak lies far below the line of sight: pruned, no loss.
            var shortPath = new Wgs84ConstantAzimuthPath(new Wgs84Point(-80.0, 35.0), 90.0, 2 * Step, Step);
            ((IWgs84ConstantAzimuthPathBasic)shortPath).Path[1].Point.Elevation_m = 5.0;
            Assert.Equal(0.0, Run(new RoPropagationModelParameters {EffectiveCurvature = K, LossMode = RoLossMode.Diffraction}, shortPath, distance_m: 2 * Step).Value, 9);
        }

        [Fact]
        public void Shadow_SmallestFresnelClearanceAndFixedAngle()
        {
            // Shadow: the ridge half a Fresnel radius into the ray gives -0.5.
            Assert.Equal(-0.5, Run(new ShPropagationModelParameters {EffectiveCurvature = K}, Profile(Ridges((3000, 0.0), (7000, -0.5)))).Value, 3);
            // Fixed angle, no tilt: the level ray from 100 m rises d^2/(2 k R) above the curved
            // earth, so an edge at that height just grazes it.
            var graze = Profile(d => Math.Abs(d - 5000) < 1 ? 100 + d * d / (2 * K * 6.371009e6) : 0.0);
            Assert.Equal(0.0, Run(new SfPropagationModelParameters {EffectiveCurvature = K}, graze).Value, 6);
        }

        [Fact]
        public void Models_RejectOtherModelsParametersAndShortPaths()
        {
            var path = Profile(_ => 0.0);
            var tx = new Transmitter(F, 60);
            var ai = new AntennaInstallation(100, 100, 0, 0, 0, 0, false);
            Assert.Throws<ArgumentException>(() => new OkPropagationModel().Evaluate(new EgPropagationModelParameters(), new FreespaceResult(), tx, ai, 10, path, 101, Step, D));
            Assert.Throws<ArgumentOutOfRangeException>(() => new LrPropagationModel().Evaluate(Lr(), null, tx, ai, 10, path, 1, Step, D));
            Assert.Throws<ArgumentException>(() => new BuFigure12PropagationModel().CreateModelParameters(new EgPropagationModelParameters()));
        }
    }
}
