/*
 * Tests facility height conversion, the table-based antenna pattern, and the free-space field
 * calculation. Directional builds an antenna whose tables give gain in dB by azimuth and by
 * elevation angle. Mount wraps it in an installation and converts degrees to radians. The expected
 * gains show that the antenna interpolates in linear power ratio, not in dB, and the field test
 * checks Freespace against a slant-path formula worked out in the test itself.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.PropagationModel;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class FacilityTests
    {
        /// <summary>
        /// Azimuth gain falls 10 dB per 90 degrees to -20 dB at the back; elevation gain is 0 dB at
        /// the horizon and -20 dB at +/-90 degrees.
        /// </summary>
        private static Tap6TableBasedAntenna Directional(double majorLobe_dBd = 0.0)
        {
            return new Tap6TableBasedAntenna(majorLobe_dBd,
                new Table<double, double>(new SortedDictionary<double, double> { { 0, 0 }, { 90, -10 }, { 180, -20 }, { 270, -10 } }),
                new Table<double, double>(new SortedDictionary<double, double> { { -90, -20 }, { 0, 0 }, { 90, -20 } }));
        }

        private static AntennaInstallation Mount(double orientation_deg = 0, double electricalTilt_deg = 0)
        {
            // AntennaInstallation takes its angles in radians, so the degree arguments are
            // converted here; 130 is the antenna height the field test's slant path starts from.
            return new AntennaInstallation(30, 130, orientation_deg * System.Math.PI / 180, electricalTilt_deg * System.Math.PI / 180, 0, 0, false);
        }

        [Fact]
        public void MobileFacility_ConvertsBetweenAglAndMslHeights()
        {
            // An AGL height adds the ground level to give MSL; an MSL height subtracts it, so 260
            // over 300 m ground gives -40, not clamped at zero.
            var agl = new MobileFacility { Height_m = 10, IsAglReferencedHeight = true };
            var msl = new MobileFacility { Height_m = 260, IsAglReferencedHeight = false };
            Assert.Equal(260.0, agl.CalcHeightMsl_m(250));
            Assert.Equal(10.0, agl.CalcHeightAgl_m(250));
            Assert.Equal(260.0, msl.CalcHeightMsl_m(250));
            Assert.Equal(10.0, msl.CalcHeightAgl_m(250));
            Assert.Equal(-40.0, msl.CalcHeightAgl_m(300));
        }

        [Fact]
        public void Tap6TableBasedAntenna_InterpolatesPowerRatiosAroundTheAzimuthCircle()
        {
            var antenna = Directional();
            int error;
            Assert.False(antenna.AzimuthUnityGain);
            // 45 degrees is halfway between 0 dB (ratio 1.0) and -10 dB (ratio 0.1): the mean
            // ratio 0.55 gives 10 log10(0.55) = -2.5964 dB, not the -5 dB a mean in dB would give.
            Assert.Equal(-2.5964, antenna.InterpolateAzimuthGain_rel_dBd(45, Mount(), 1.0, out error), 4);  // between 1.0 and 0.1
            Assert.Equal(0, error);
            // A 90 degree orientation makes azimuth 135 read the pattern at 45.
            Assert.Equal(-2.5964, antenna.InterpolateAzimuthGain_rel_dBd(135, Mount(90), 1.0, out error), 4); // turned by the orientation
            // 315 lies between the 270 key and 0 reached again at 360, so it gives the same
            // -2.5964.
            Assert.Equal(-2.5964, antenna.InterpolateAzimuthGain_rel_dBd(315, Mount(), 1.0, out error), 4);   // wraps past the last key
            Assert.Equal(-10.0, antenna.InterpolateAzimuthGain_rel_dBd(90, Mount(), 1.0, out error), 9);
            // a main lobe above the table's peak shifts every gain down by the difference
            Assert.Equal(-3.0, Directional(3.0).InterpolateAzimuthGain_rel_dBd(0, Mount(), 1.0, out error), 9);
        }

        [Fact]
        public void Tap6TableBasedAntenna_ElevationGainFollowsTiltAndMode()
        {
            var antenna = Directional();
            int error;
            // Elevation 45 is halfway between ratios 1.0 and 0.01: 10 log10(0.505) = -2.9671; a 10
            // degree tilt moves the lookup to 35 degrees, ratio 1 - 0.99 * 35/90 = 0.615, or
            // -2.1112 dB.
            Assert.Equal(-2.9671, antenna.InterpolateElevationGainRelDbd(0, 45, Mount(), ElevationGainInterpolationMode.Default, 1.0, out error), 4);
            Assert.Equal(-2.1112, antenna.InterpolateElevationGainRelDbd(0, 45, Mount(0, 10), ElevationGainInterpolationMode.Default, 1.0, out error), 4);
            // HorizontalPlane mode ignores the elevation angle and gives the horizon gain of 0 dB.
            Assert.Equal(0.0, antenna.InterpolateElevationGainRelDbd(0, 45, Mount(), ElevationGainInterpolationMode.HorizontalPlane, 1.0, out error), 9);
            // -95 lies past the table's -90 key and gets that key's -20 dB.
            Assert.Equal(-20.0, antenna.InterpolateElevationGainRelDbd(0, -95, Mount(), ElevationGainInterpolationMode.Default, 1.0, out error), 9);

            // Empty tables mean unity gain, so the pattern gives 0 dB whatever major lobe value is
            // passed.
            var unity = new Tap6TableBasedAntenna(2.0, new Table<double, double>(new SortedDictionary<double, double>()), new Table<double, double>(new SortedDictionary<double, double>()));
            Assert.True(unity.AzimuthUnityGain && unity.ElevationUnityGain);
            Assert.Equal(0.0, unity.InterpolateAzimuthGain_rel_dBd(45, Mount(), 1.0, out error));
        }

        [Fact]
        public void Freespace_FieldFromErpDistanceAndPatternGains()
        {
            var tx = new Transmitter(100.0, 30.0);
            // 45 is the azimuth (the directional case below gets the 45 degree gain), 10000 the
            // distance in metres and 10 the receiver height.
            var omni = Freespace.CalculateField(tx, new OmnidirectionalAntenna(2.0, true), Mount(), 100, 45, 10000, 10, ElevationGainInterpolationMode.Default);
            // The slant distance sqrt(10000^2 + 120^2) is about 10000.72 m, and the field drops by
            // 20 log10 of it.
            double slantField_dBu = 106.92 + 30.0 - 20 * System.Math.Log10(System.Math.Sqrt(10000.0 * 10000.0 + 120.0 * 120.0));
            Assert.Equal(slantField_dBu, omni.FreespaceField_dBu, 9);       // over the slant path from 130 m to 10 m
            // An omnidirectional pattern adds no gain, so the combined ERP stays at the
            // transmitter's 30 dBm.
            Assert.Equal(30.0, omni.AzElErp_dBm, 9);
            // Built with false, the omni antenna still gives 0 dB relative gain in azimuth.
            Assert.Equal(0.0, new OmnidirectionalAntenna(3.0, false).InterpolateAzimuthGain_rel_dBd(45, Mount(), 1.0, out int error));

            var directional = Freespace.CalculateField(tx, Directional(), Mount(), 100, 45, 10000, 10, ElevationGainInterpolationMode.Default);
            Assert.Equal(-2.5964, directional.AzimuthAntennaGain_dBd, 4);
            Assert.Equal(30.0 - 2.5964, directional.AzimuthErp_dBm, 4);
            // The combined ERP is the transmitter's 30 dBm plus the azimuth gain plus the
            // elevation gain, all in dB.
            Assert.Equal(directional.AzElErp_dBm, 30.0 + directional.AzimuthAntennaGain_dBd + directional.AzElAntennGain_dBd, 9);
            Assert.True(directional.AzElAntennGain_dBd < 0);                 // the receiver is 0.69 deg below the antenna
            Assert.Equal(slantField_dBu + directional.AzElErp_dBm - 30.0, directional.FreespaceField_dBu, 9);
            // A zero distance throws instead of giving an infinite field.
            Assert.Throws<System.ArgumentOutOfRangeException>(() => Freespace.CalculateField(tx, Directional(), Mount(), 100, 45, 0, 10, ElevationGainInterpolationMode.Default));
        }
    }
}
