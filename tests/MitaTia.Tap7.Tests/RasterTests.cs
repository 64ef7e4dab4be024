/*
 * Opens elevation and land-use sources through the shared module on small grids written by the
 * fixture. The tests check lookups with each interpolator and the descriptor each lookup records
 * on the point. They also cover scaling from a .prj that declares feet and leaving no-data and
 * out-of-extent results unscaled. The rest covers multi-source fallback past unreadable entries
 * and class-code lookup from an ASCII grid.
 */
using System.IO;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Tests
{
    [Collection("Geo")]
    public class RasterTests
    {
        // 4 x 4 cells of 0.01 deg from (-100, 40.04); one no-data cell at column 2, row 2.
        private static readonly float[,] Dem =
        {
            { 100, 110, 120, 130 },
            { 200, 210, 220, 230 },
            { 300, 310, -9999, 330 },
            { 400, 410, 420, 430 }
        };

        /// <summary>
        /// This is an ESRI text-style .prj whose Zunits FEET must turn into a factor of 0.3048.
        /// </summary>
        private const string FeetPrj = "Projection    GEOGRAPHIC\nDatum         WGS84\nZunits        FEET\nUnits         DD\nSpheroid      WGS84\nXshift        0.0\nYshift        0.0\nParameters\n";

        private readonly GeoFixture _fx;
        public RasterTests(GeoFixture fx) { _fx = fx; }

        /// <summary>
        /// x counts columns east and y counts rows south from the upper-left corner, so fractions
        /// fall inside a cell. For example, (0.3, 1.3) is row 1, column 0, which holds 200.
        /// </summary>
        private static Wgs84Point Cell(double x, double y) => new Wgs84Point(-100.0 + x * 0.01, 40.04 - y * 0.01);

        /// <summary>
        /// Interpolators are picked by their display names.
        /// </summary>
        private IRasterInterpolator<double, float> Interpolator(string name) =>
            _fx.Module.InterpolatorFactory.CreateRasterElevationInterpolator(name);

        [Fact]
        public void ElevationSource_LooksUpWithEachInterpolator()
        {
            using (var dem = _fx.Module.ElevationSourceFactory.CreateElevationSourceFromFile(_fx.WriteFlt("dem", -100, 40.04, 0.01, Dem, GeoFixture.WgsPrj)))
            {
                Assert.Equal(-9999.0, dem.NoData);
                // The bottom edge is 40.04 - 4 * 0.01 = 40.0.
                Assert.Equal(-100.0, dem.CircumscribedExtent.TopLeft.X_deg, 6);
                Assert.Equal(40.0, dem.CircumscribedExtent.BottomRight.Y_deg, 6);

                var pt = Cell(0.3, 1.3);
                Assert.Equal(200.0, dem.Lookup_m(pt, Interpolator("Closest point")), 3);
                Assert.Equal(RasterInterpolationStatus.FullySatisfied, pt.ElevationDescriptor.InterpolationStatus);
                Assert.Same(dem, pt.ElevationDescriptor.Source);
                // XPixel is the fractional column measured from the grid's left edge.
                Assert.Equal(0.3, pt.ElevationDescriptor.XPixel, 6);

                // On the corner shared by the four upper-left cells, FCC 4-point takes their mean.
                Assert.Equal(155.0, dem.Lookup_m(Cell(1.0, 1.0), Interpolator("FCC 4-point")), 3);
            }
        }

        [Fact]
        public void ElevationSource_NoDataAndOutOfRangeAreNotScaled()
        {
            using (var dem = _fx.Module.ElevationSourceFactory.CreateElevationSourceFromFile(_fx.WriteFlt("demft", -100, 40.04, 0.01, Dem, FeetPrj)))
            {
                Assert.Equal(0.3048, dem.ToMeters, 6);
                // 200 ft * 0.3048 = 60.96 m.
                Assert.Equal(200.0 * 0.3048, dem.Lookup_m(Cell(0.3, 1.3), Interpolator("Closest point")), 3);

                var interp = Interpolator("Closest point");
                // This point lies in the -9999 cell.
                var pt = Cell(2.3, 2.3);
                var v = dem.Lookup_m(pt, interp);
                Assert.Equal(RasterInterpolationStatus.NoData, pt.ElevationDescriptor.InterpolationStatus);
                Assert.True(dem.IsNoData(v));
                // Only one NoData lookup has been made on this source so far; the earlier one was
                // fully satisfied.
                Assert.Equal(1, dem.GetStatusCount(RasterInterpolationStatus.NoData));

                var outside = new Wgs84Point(-99.9, 40.02);
                // The point lies east of the grid's -99.96 edge. It returns the raw -9999, not
                // -9999 * 0.3048, and records no source.
                Assert.Equal(-9999.0, dem.Lookup_m(outside, interp));
                Assert.Null(outside.ElevationDescriptor.Source);
            }
        }

        [Fact]
        public void ElevationFactory_MultiSourceSkipsMissingAndUnsupportedFiles()
        {
            var f = _fx.Module.ElevationSourceFactory;
            var west = _fx.WriteFlt("west", -100, 40.04, 0.01, Dem, GeoFixture.WgsPrj);
            // The east grid starts exactly where the west one ends.
            var east = _fx.WriteFlt("east", -99.96, 40.04, 0.01, new float[,] { { 1, 2 }, { 3, 4 } }, GeoFixture.WgsPrj);
            var text = _fx.NewPath("notes.txt");
            File.WriteAllText(text, "x");

            Assert.Null(f.CreateElevationSourceFromFile(text));
            // A missing file throws here, while an unsupported file on the line above gives null.
            Assert.Throws<FileNotFoundException>(() => f.CreateElevationSourceFromFile(text + ".flt"));
            // Without a .prj no transform to WGS84 can be built: the grid is not taken as opened.
            var noPrj = _fx.WriteFlt("noprj", -100, 40.04, 0.01, Dem, GeoFixture.WgsPrj);
            File.Delete(Path.ChangeExtension(noPrj, "prj"));
            Assert.Null(f.CreateElevationSourceFromFile(noPrj));

            // The list includes the unsupported and missing paths, yet building the multi-source
            // neither throws nor comes out empty.
            using (var multi = f.CreateMultiSourceFromFiles(new[] { west, text, text + ".flt", east }))
            {
                Assert.False(multi.IsEmpty);
                IElevationSource from;
                // Column (-99.957 + 99.96) / 0.01 = 0.3 and row (40.04 - 40.027) / 0.01 = 1.3 fall
                // in the east grid's row 1, column 0, which holds 3.
                Assert.Equal(3.0, multi.Lookup_m(new Wgs84Point(-99.957, 40.027), Interpolator("Closest point"), out from), 3);
                Assert.EndsWith("east.flt", from.DataSourceAbsoluteUri.LocalPath);
                // Row 3, column 1 exists only in the west grid, where it holds 410.
                Assert.Equal(410.0, multi.Lookup_m(Cell(1.3, 3.3), Interpolator("Closest point")), 3);
            }
        }

        [Fact]
        public void LulcSource_LooksUpClassCodes()
        {
            // Two rows of three 0.01-degree cells from (-100, 40.02) down to 40.00; the 255 cell
            // is the header's no-data value.
            var path = _fx.WriteAsc("nlcd_small", -100, 40.02, 0.01, new[,] { { 11, 21, 41 }, { 82, 255, 90 } });
            var f = _fx.Module.LulcSourceFactory;

            using (var lulc = f.CreateSourceFromFile(path, _fx.Module.DefaultLandUseEncoding))
            {
                // (-99.985, 40.015) falls in row 0, column 1, which holds 21.
                var pt = new Wgs84Point(-99.985, 40.015);
                Assert.Equal((byte)21, lulc.Lookup(pt));
                Assert.Equal((byte)21, pt.LandUseDescriptor.LandUse);
                Assert.Equal((byte)82, lulc.Lookup(new Wgs84Point(-99.995, 40.005)));
                // This point is in the 255 cell; the next line's point lies outside the grid, and
                // both report no-data.
                Assert.True(lulc.IsNoData(lulc.Lookup(new Wgs84Point(-99.985, 40.005))));
                Assert.True(lulc.IsNoData(lulc.Lookup(new Wgs84Point(-99.5, 40.005))));
                Assert.Same(_fx.Module.DefaultLandUseEncoding, lulc.Encoding);
            }
            // A file named nlcd_small.asc gives no encoding, whereas nlcd_2011.tif maps to NLCD.
            Assert.Null(f.GetEncodingFromFileName(path));
            Assert.Equal("NLCD", f.GetEncodingFromFileName("nlcd_2011.tif").SchemeName);
        }
    }
}
