/*
 * Tests the radio-path helpers: wavelength, Fresnel zones, refraction bulge, slant path, average
 * terrain height, and the microwave fade margin and reliability engine. Paths are built with flat
 * or evenly rising terrain so that expected values can be worked out by hand. The reliability test
 * builds one fade margin result and then feeds it through space diversity, then frequency
 * diversity, then their combination, each step taking the previous step's output.
 */
using System;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Receiver;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.RF;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class RfTests
    {
        [Fact]
        public void FresnelZoneAndWave_RadiusFromWavelengthAndDistances()
        {
            // The frequency is in MHz: 299792458 m/s divided by 1000 MHz is 0.2998 m.
            Assert.Equal(0.299792458, Wave.FrequencyToWavelength_m(1000.0), 12);
            var zone = new FresnelZone(1, 1000.0);
            Assert.Equal(27.3767, zone.RadiusByDistance(5000, 5000), 4);      // sqrt(0.2998 * 5000 * 5000 / 10000)
            // RadiusByPath takes the distance from one end and the total length, so (2500, 10000)
            // equals RadiusByDistance(2500, 7500).
            Assert.Equal(zone.RadiusByDistance(2500, 7500), zone.RadiusByPath(2500, 10000), 9);
            Assert.Equal(0.0, zone.RadiusByPath(0, 10000));
            // The radius of zone n grows with the square root of n.
            Assert.Equal(Math.Sqrt(2) * zone.RadiusByDistance(5000, 5000), new FresnelZone(2, 1000.0).RadiusByDistance(5000, 5000), 9);
            // Two zero distances and a zone number of 0 are both rejected.
            Assert.Throws<ArgumentException>(() => zone.RadiusByDistance(0, 0));
            Assert.Throws<ArgumentOutOfRangeException>(() => new FresnelZone(0, 1000.0));
        }

        [Fact]
        public void RefractionAndSlantPath_BulgeTheMidPathAndAngleDownToTheReceiver()
        {
            // At mid-path on 30 km with k = 4/3 the height is raised by 13.2469 m; k = 0 leaves
            // the height unchanged.
            Assert.Equal(113.2469, Refraction.BendUp(4.0 / 3.0, 100.0, 30000.0, 15000.0), 4);
            Assert.Equal(100.0, Refraction.BendUp(0.0, 100.0, 30000.0, 15000.0));

            var path = new Wgs84ConstantAzimuthPath(new Wgs84Point(10, 10), 0.0, 30000.0, 15000.0);
            foreach (var p in path.Path) p.Point.Elevation_m = 100.0;
            path.Path[1].Point.ObstructionHeight_m = 5.0;
            // The middle point gets its 5 m obstruction as well as the bulge: 100 + 5 + 13.2469 =
            // 118.2469; the end points stay at 100.
            Assert.Equal(new[] { 100.0, 118.2469, 100.0 }, Refraction.BendUp(4.0 / 3.0, path, 3, 30000.0).Select(v => Math.Round(v, 4)));
            // The count argument limits how many offsets come back.
            Assert.Equal(2, Refraction.BendUpOffsets(4.0 / 3.0, path, 2, 30000.0).Count);

            // Transmitter height, receiver height, distance: atan(120 / 10000) is 0.6875 degrees,
            // and the slant length is sqrt(10000^2 + 120^2) = 10000.72 m.
            var slant = SlantPath.Calculate(130.0, 10.0, 10000.0);
            Assert.Equal(-0.68750, slant.Item1, 4);                              // transmitter above: negative angle
            Assert.Equal(10000.72, slant.Item2, 2);
            // At zero distance the receiver is straight below, so the angle is 90.
            Assert.Equal(90.0, SlantPath.Calculate(130.0, 10.0, 0.0).Item1);
        }

        [Fact]
        public void AverageTerrainHeight_AveragesThe3To15KmStretchUpToTheReceiver()
        {
            var path = new Wgs84ConstantAzimuthPath(new Wgs84Point(10, 10), 90.0, 20000.0, 1000.0);
            // Points lie every 1 km to 20 km, with 10 m of elevation per km.
            for (int i = 0; i < path.Path.Count; i++) path.Path[i].Point.Elevation_m = 10.0 * i;
            // Points from 3 to 15 km hold 30 to 150, mean 90; limited to 10 points, 30 to 90 gives
            // 60; 3 points end before 3 km and give 0.
            Assert.Equal(90.0, AverageTerrainHeight.Calculate(path, path.Path.Count, path.ElevationList), 9);   // 30..150
            Assert.Equal(60.0, AverageTerrainHeight.Calculate(path, 10, path.ElevationList), 9);                // 30..90
            Assert.Equal(0.0, AverageTerrainHeight.Calculate(path, 3, path.ElevationList));                    // ends before 3 km
            // A custom 1..2 km range averages 10 and 20.
            Assert.Equal(15.0, AverageTerrainHeight.Calculate(path, 5, path.ElevationList, 1000, 2000), 9);
            Assert.Throws<ArgumentOutOfRangeException>(() => AverageTerrainHeight.Calculate(path, 0, path.ElevationList));
        }

        [Fact]
        public void MicrowaveReliabilityEngine_FadeMarginOutageAndDiversityImprovement()
        {
            var engine = new MicrowaveReliabilityEngine();
            // The third argument is needed for frequency diversity; a transmitter built without it
            // is rejected at the end of this test.
            var tx = new Transmitter(6000.0, 30.0, 6100.0);
            var rx = new Receiver(6000.0, 50.0, -80.0);
            Func<double, ReceiverDigitalSpecifications, ReceiverLosses, ICompositeFadeMarginResult> cfm = (required, digital, losses) =>
                engine.CalculateCfm(tx, 30.0, new TransmitterLosses(2.0), rx, 30.0, new ReceiverGains(0.0), losses, digital, required > 0 ? required : (double?)null, 30000.0, 0.0);

            var primaryCfm = cfm(0, null, new ReceiverLosses(2.0));
            Assert.Equal(137.5755, primaryCfm.FreespaceLoss_dB, 4);
            // 30 dBm + 30 dB - 2 dB + 30 dB + 0 dB - 2 dB - 137.5755 dB gives -51.5755 dBm.
            Assert.Equal(-51.5755, primaryCfm.ReceivedSignalLevel_dBm, 4);
            // The margin over the -80 dBm sensitivity: -51.5755 + 80 = 28.4245 dB; with no digital
            // specs the composite margin equals it.
            Assert.Equal(28.4245, primaryCfm.ThermalFadeMargin_dB, 4);
            Assert.Equal(primaryCfm.ThermalFadeMargin_dB, primaryCfm.CompositeFadeMargin_dB);
            // The thermal and dispersive margins combine as -10 log10(10^-2.84245 + 10^-3.0) =
            // 26.1309 dB.
            Assert.Equal(26.1309, cfm(0, new ReceiverDigitalSpecifications { DispersiveFadeMargin_dB = 30.0 }, new ReceiverLosses(2.0)).CompositeFadeMargin_dB, 4);
            Assert.Equal(13.1876, cfm(60.0, null, null).ThermalFadeMargin_dB, 4);   // the required field stands in for the sensitivity

            var primary = engine.CalculateAnalogReliability(primaryCfm, 1.0, 0.25, 6000.0, 30000.0);
            Assert.Equal(3.49146e-5, primary.OutageProportion, 9);
            // Reliability is one minus outage.
            Assert.Equal(1.0 - primary.OutageProportion, primary.ReliabilityProportion, 12);

            // The extra loss cuts this receiver's margin from 28.4245 to 25 dB.
            var diversity = engine.CalculateAnalogReliability(cfm(0, null, new ReceiverLosses(2.0 + 28.424549897933872 - 25.0)), 1.0, 0.25, 6000.0, 30000.0);
            var space = engine.CalculateAnalogSpaceDiversityImprovement(primary, diversity, 6000.0, 10.0, 30000.0);
            Assert.Equal(7.66916, space.Improvement, 4);                          // from the smaller (25 dB) margin
            Assert.Equal(DiversityMode.Primary, space.Mode);
            // Diversity divides the primary outage by the improvement; with zero antenna spacing
            // the improvement is 1.
            Assert.Equal(primary.OutageProportion / space.Improvement, space.OutageProportion, 12);
            Assert.Equal(1.0, engine.CalculateAnalogSpaceDiversityImprovement(primary, diversity, 6000.0, 0.0, 30000.0).Improvement);

            var frequency = engine.CalculateAnalogFrequencyDiversityImprovement(tx, space);
            Assert.Equal(2.89897, frequency.Improvement, 4);                      // 0.25 * 100 / 6000 * 10^(28.42/10)
            var combined = engine.CalculateCombinedAnalogDiversityImprovement(space, frequency);
            Assert.Equal(space.Improvement * frequency.Improvement, combined.Improvement, 9);
            // 3.49146e-5 divided by 7.66916 * 2.89897 (about 22.23) gives 1.57042e-6.
            Assert.Equal(1.57042e-6, combined.OutageProportion, 10);
            Assert.Throws<ArgumentException>(() => engine.CalculateAnalogFrequencyDiversityImprovement(new Transmitter(6000.0, 30.0), primary));
        }
    }
}
