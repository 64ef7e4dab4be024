/*
 * Checks what GeoModule.Initialize sets up and what its spatial reference factory returns, all
 * against the fixture's GDAL root. Covered are the environment and PATH, datum lookup by name,
 * alias and EPSG code, creation of projected references, coordinate range checks, a NAD27-to-WGS84
 * transform, and the descriptor lists read from the fixture's two CSV files.
 */
using System;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Tests
{
    [Collection("Geo")]
    public class GeoModuleTests
    {
        private readonly GeoFixture _fx;
        public GeoModuleTests(GeoFixture fx) { _fx = fx; }

        [Fact]
        public void Initialize_RegistersGdalAndBuildsFactories()
        {
            // This uses a separate module with null settings, not the fixture's; Initialize must
            // still supply Settings and every factory.
            var gm = new GeoModule();
            gm.Initialize(null);

            Assert.NotNull(gm.Settings);
            Assert.NotNull(gm.ElevationSourceFactory);
            Assert.NotNull(gm.LulcSourceFactory);
            Assert.NotNull(gm.DefaultLandUseEncoding);
            Assert.NotNull(gm.SurfaceFeatureSourceFactory);
            Assert.NotNull(gm.VectorSourceFactory);
            Assert.NotNull(gm.InterpolatorFactory);
            Assert.NotNull(gm.ShapefileBuilderFactory);
            Assert.Equal(4326, gm.SpatialReferenceFactory.Wgs84SpatialReference.EpsgCode);
        }

        [Fact]
        public void Initialize_WithGdalRootPath_SetsGdalEnvironmentAndKeepsPath()
        {
            var data = Path.Combine(_fx.Root, "gdal-data");
            // These values come from the fixture's Initialize call: GDAL_DATA is the gdal-data
            // folder, and PROJ_LIB is the proj/share folder where proj.db was copied.
            Assert.Equal(data, Environment.GetEnvironmentVariable("GDAL_DATA"));
            Assert.Equal(Path.Combine(data, "proj", "share"), Environment.GetEnvironmentVariable("PROJ_LIB"));

            var path = Environment.GetEnvironmentVariable("PATH").Split(Path.PathSeparator);
            Assert.Equal(Path.Combine(_fx.Root, Environment.Is64BitProcess ? "x64" : "x86"), path[0]);
            // The rest of PATH must be the old entries in their old order, minus any that name a
            // folder that does not exist.
            var before = _fx.PathBefore.Split(Path.PathSeparator).Where(Directory.Exists);
            Assert.Equal(before, path.Skip(1));
        }

        [Theory]
        [InlineData("NAD27", "NAD 27", 4267)]
        [InlineData("NAD83", "nad-83", 4269)]
        [InlineData("WGS72", "WGS 72", 4322)]
        [InlineData("WGS84", "wgs-84", 4326)]
        public void SpatialReferenceFactory_LooksUpDatumsByNameAliasAndEpsg(string name, string alias, int epsg)
        {
            var f = _fx.Module.SpatialReferenceFactory;
            var sr = f.Lookup(name);

            // Assert.Same requires one cached instance per datum, so the name, the alias and the
            // EPSG code all return the same object. The aliases differ in case, spacing and
            // hyphens.
            Assert.Same(sr, f.Lookup(alias));
            Assert.Same(sr, f.LookupByEpsg(epsg));
            Assert.Equal(epsg, sr.EpsgCode);
            Assert.True(sr.IsGeographic);
            Assert.Equal("Geographic", sr.Category);
            // An unknown name gives null, not an exception.
            Assert.Null(f.Lookup("NAD99"));
        }

        [Fact]
        public void SpatialReferenceFactory_CreatesProjectedByEpsgAndRangeChecksCoordinates()
        {
            var f = _fx.Module.SpatialReferenceFactory;
            var utm = f.LookupByEpsg(32617);

            Assert.True(utm.IsProjected);
            Assert.Equal("Projected", utm.Category);
            Assert.Contains("UTM zone 17N", utm.WellKnownText);
            // Projected references are cached too, so a second lookup returns the same object.
            Assert.Same(utm, f.LookupByEpsg(32617));

            var c = f.CreateCoordinate(-100.5, 40.25, 4326);
            Assert.Equal(-100.5, c.X);
            Assert.Equal(40.25, c.Y);
            Assert.Same(f.Wgs84SpatialReference, c.Srs);
            // A longitude of 200 is out of range and gives null; so does EPSG code 0 on the next
            // line.
            Assert.Null(f.CreateCoordinate(200.0, 40.0, 4326));
            Assert.Null(f.CreateCoordinate(-100.0, 40.0, 0));
        }

        [Fact]
        public void CoordinateTransform_Nad27ToWgs84_ShiftsByTheDatumDifference()
        {
            var f = _fx.Module.SpatialReferenceFactory;
            var nad27 = f.Lookup("NAD27");
            var xform = f.Wgs84SpatialReference.CreateTransformFrom(nad27);

            var p = xform.Transform(nad27.CreateCoordinate(-100.0, 40.0));
            var list = xform.Transform(new[] { nad27.CreateCoordinate(-100.0, 40.0), nad27.CreateCoordinate(-90.0, 35.0) });

            // GDAL keeps x = longitude; the NAD27 shift in Kansas is some tens of metres west.
            Assert.Same(f.Wgs84SpatialReference, p.Srs);
            // At 40 degrees north a degree of longitude is about 85.3 km. The allowed shift of
            // 0.0001 to 0.001 degrees west is therefore about 8.5 to 85 m.
            Assert.InRange(p.X, -100.001, -100.0001);
            Assert.InRange(p.Y, 39.999, 40.001);
            // The list overload must agree with the single-point overload to nine decimal places.
            Assert.Equal(p.X, list[0].X, 9);
            Assert.InRange(list[1].X, -90.01, -89.99);
            // The input coordinate is already WGS 84, not NAD27, so the transform rejects it.
            Assert.Throws<ArgumentException>(() => xform.Transform(f.Wgs84SpatialReference.CreateCoordinate(0, 0)));
        }

        [Fact]
        public void DescriptorLists_ReadGdalDataCsvAndSkipUnsupportedCodes()
        {
            var f = _fx.Module.SpatialReferenceFactory;

            var geo = f.GetGeographicList();
            var proj = f.GetProjectedList();

            // Names come only from gcs.csv in file order, with the blank line skipped.
            Assert.Equal(new[] { "NAD27", "WGS 84" }, geo.Select(d => d.Name));
            Assert.All(geo, d => Assert.Equal("Geographic", d.Category));
            // Of the two rows, 32600 is dropped; UOM code 9001 is reported as "metre".
            Assert.Equal(new[] { 32617 }, proj.Select(d => d.EpsgCode));
            Assert.Equal("metre", proj.Single().ProjectionLinearUnits);
            Assert.Equal("NAD27", f.GetDescriptorByEpsg(4267).Name);
            // Lookup finds WGS72 (4322) by name, but descriptors come only from the CSV, and 4322
            // is not in it.
            Assert.Null(f.GetDescriptorByEpsg(4322));
        }
    }
}
