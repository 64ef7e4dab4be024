/*
 * Runs a full radial study with the Longley-Rice model over a flat fixture grid. The fields at 10
 * and 20 km are checked against the plane-earth two-ray estimate, which tests the elevation
 * source, path sampling and model together.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.PropagationModel.Itm;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Radial;
using Moq;
using Xunit;

namespace MitaTia.Tap7.Tests.Models
{
    [Collection("Geo")]
    public class LongleyRiceStudyTests
    {
        private readonly GeoFixture _fx;
        public LongleyRiceStudyTests(GeoFixture fx) { _fx = fx; }

        [Fact]
        public void LongleyRiceRadialStudy_OnFlatGroundGivesFieldsNearTheTwoRayFigure()
        {
            // 100 MHz, 1 kW ERP, transmitter 30 m and receiver 10 m above a flat grid at 0 m.
            var dem = _fx.WriteFlt("flat", -100.05, 40.05, 0.01, new float[10, 35], GeoFixture.WgsPrj);
            // The flat grid has 35 columns of 0.01 degrees from -100.05, reaching -99.70. A point
            // 20 km east of -100.0 at 40 degrees north lies near -99.766, so the whole path stays
            // on the grid.
            var model = new LrPropagationModel();
            var site = new FixedFacility
            {
                Location = new Wgs84Point(-100.0, 40.0, 0.0), Transmitter = new Transmitter(100.0, 60.0),
                Antenna = new OmnidirectionalAntenna(0.0, true), AntennaInstallation = new AntennaInstallation(30.0, 30.0, 0, 0, 0, 0, false)
            };
            // Cells without data read as 0 m, and land use is switched off, so only terrain enters
            // the path.
            var job = new StudyJobParameters(
                new TopographicParameters(100.0, _fx.Module.ElevationSourceFactory.CreateMultiSourceFromFiles(new[] { dem }),
                                          new ElevationClosestPointInterpolator(), new ConstantValueElevationGeoRasterNoDataPolicy(0)),
                new LulcParameters(false, false, null, null), model, PropagationModelTests.Lr(), site,
                new MobileFacility { Height_m = 10, IsAglReferencedHeight = true }, new AllStudyPointFilter(),
                new NullStudyPathPreProcessor(), new NullStudyPathPostProcessor());
            // By Moq's rules this mock returns true from ReportProgress for any arguments.
            var progress = Mock.Of<IStudyProgress>(p => p.ReportProgress(It.IsAny<int>(), It.IsAny<int>(), It.IsAny<TimeSpan>()));

            // A single radial runs due east (azimuth 90) for 20 km.
            var radial = RadialStudyEngine.Execute(new RadialStudyJobParameters(new List<IPolarVector> { new PolarVector(90, 20000) }, 5000.0), job, progress);

            var points = radial.Results.Single().Results;
            foreach (var d in new[] { 10000.0, 20000.0 })
            {
                // Study points are matched by distance within 1 m, not by index.
                var point = points.Single(p => Math.Abs(p.Point.Distance_m - d) < 1);
                // The free-space field for 1 kW ERP at 10 km is 106.92 + 60 - 80 = 86.92 dBu. The
                // excess loss is 160 - 49.54 - 92.45 = 18.01 dB, so the expected field is about
                // 68.9 dBu.
                var twoRay_dBu = 106.92 + 60 - 20 * Math.Log10(d) - (40 * Math.Log10(d) - 20 * Math.Log10(30 * 10) - PropagationModelTests.FreespaceLoss_dB(d));
                // The band is lopsided: the model may fall up to 2 dB below the estimate but only
                // 1 dB above it.
                Assert.InRange(point.Field_dBu, twoRay_dBu - 2, twoRay_dBu + 1);
            }
        }
    }
}
