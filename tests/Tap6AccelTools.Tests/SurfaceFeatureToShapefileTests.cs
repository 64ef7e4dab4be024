/*
 * Tests the surface-feature-to-shapefile tool outside WPF. LayOutInstall creates a temporary
 * install that the App Paths key points to. WriteSurfaceFeatures puts a two-row surface feature
 * DBF in its SURFACE folder. Generate repeats the conversion the view's button makes. The first
 * test checks the shapefile's geometry and attributes, and that a second run replaces it. The
 * second test drives the view model's names and checks when CanGenerate turns off.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DotNetDBF;
using Microsoft.Win32;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;
using Tap6AccelTools.SurfaceFeatureToShapefile;
using Xunit;
using NtsShapefile = NetTopologySuite.IO.Esri.Shapefile;

namespace Tap6AccelTools.Tests
{
    /// <summary>
    /// The tool's one job as its view joins it: the view model holds the names, and Generate (code-behind of the WPF
    /// view, which does not load under Mono) makes the three calls repeated in <see cref="Generate"/>.
    /// </summary>
    public class SurfaceFeatureToShapefileTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance per test, so each test gets its own root, removed again by
        /// Dispose.
        /// </summary>
        private readonly string _root = Path.Combine(Path.GetTempPath(), "t6tools_" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            try { Directory.Delete(_root, true); } catch (IOException) { }
        }

        /// <summary>
        /// An install folder of the older version with SURFACE and the gdal data its installer ships, found through
        /// the App Paths key (Mono keeps HKLM under MONO_REGISTRY_PATH: this run's own folder).
        /// </summary>
        private string LayOutInstall()
        {
            // Set before the registry write, so the HKLM key lives under this test's folder.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(_root, "registry"));
            var folder = Path.Combine(_root, "TAP6");
            Directory.CreateDirectory(Path.Combine(folder, "SURFACE"));
            Directory.CreateDirectory(Path.Combine(folder, "gdal", Environment.Is64BitProcess ? "x64" : "x86"));
            var share = Path.Combine(folder, "gdal", "gdal-data", "proj", "share");
            Directory.CreateDirectory(share);
            var proj = new[] { Environment.GetEnvironmentVariable("PROJ_DATA"), Environment.GetEnvironmentVariable("PROJ_LIB"), "/usr/share/proj" }
                .First(d => !string.IsNullOrEmpty(d) && File.Exists(Path.Combine(d, "proj.db")));
            File.Copy(Path.Combine(proj, "proj.db"), Path.Combine(share, "proj.db"));
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\swtap32.exe", "Path", folder);
            // Returns the SURFACE folder as Tap6Environment resolves it through the key, which
            // also checks the key was written.
            return Tap6Environment.GetSurfaceFeaturesFolder();
        }

        private static string WriteSurfaceFeatures(string folder)
        {
            var path = Path.Combine(folder, "bldg.dbf");
            // Helper field makers: c makes 20-character text fields, and n8 makes numeric fields
            // 14 wide with 6 decimals.
            var c = new Func<string, DBFField>(n => new DBFField(n, NativeDbType.Char, 20));
            var n8 = new Func<string, DBFField>(n => new DBFField(n, NativeDbType.Numeric, 14, 6));
            using (var w = new DBFWriter(path))
            {
                w.Fields = new[] { c("OBS_ID"), n8("OBS_LAT"), n8("OBS_LON"), c("OBS_DATUM"), n8("OBS_BASE"), c("OBS_BASEUN"),
                                   n8("OBS_HGT"), c("OBS_HGTUN"), n8("OBS_RADIUS"), c("OBS_RADUN"), c("OBS_TYPE"), c("OBS_DESC"),
                                   c("OBS_CALC"), c("OBS_LULC") };
                // T1 is a 100 ft tower of type K with a 50 m radius. C1 is type C with a 200 m
                // radius. The asserts below map K to KnifeEdgeObstruction and C to Clutter.
                w.WriteRecord("T1", 34.5, -85.5, "NAD 83", 300.0, "ft", 100.0, "ft", 50.0, "m", "K", "Tower", "Y", "");
                w.WriteRecord("C1", 34.6, -85.4, "WGS 84", 0.0, "m", 10.0, "m", 200.0, "m", "C", "Town", "N", "21");
            }
            return path;
        }

        /// <summary>GenerateButton_Click after its checks pass (the existing shapefile is replaced).</summary>
        private static bool Generate(SurfaceFeatureToShapefileVm vm)
        {
            // Sets up GDAL and the GeoModule as Tap6Install does, rethrowing setup errors; the
            // module supplies the spatial reference factory.
            GdalTap6.SetRuntimeEnvironment(false, ex => throw ex);
            var gm = new GeoModule();
            gm.Initialize((IApplicationSettings)null);
            return Tap6SurfaceFeatureToShapefileConverter.Convert(vm.SurfaceFeatureFilename, vm.ShapefileFilename, true, gm.SpatialReferenceFactory);
        }

        [Fact]
        public void GenerateWritesOnePolygonPerSurfaceFeatureAndReplacesAnEarlierShapefile()
        {
            var dbf = WriteSurfaceFeatures(LayOutInstall());
            var vm = new SurfaceFeatureToShapefileVm { SurfaceFeatureFilename = dbf };
            // The default output name is the source name plus "_t7.shp", in the same folder.
            Assert.Equal(Path.Combine(Path.GetDirectoryName(dbf), "bldg_t7.shp"), vm.ShapefileFilename);
            Assert.True(vm.CanGenerate);

            Assert.True(Generate(vm));
            // A second run on the same names replaces the first shapefile rather than adding to it.
            Assert.True(Generate(new SurfaceFeatureToShapefileVm { SurfaceFeatureFilename = dbf }));

            var features = NtsShapefile.ReadAllFeatures(vm.ShapefileFilename);
            // Two features after two runs shows the second run replaced the first output instead
            // of appending to it.
            Assert.Equal(2, features.Length);
            var tower = features.Single(f => ((string)f.Attributes["OBS_ID"]).Trim() == "T1");
            var town = features.Single(f => ((string)f.Attributes["OBS_ID"]).Trim() == "C1");
            Assert.Equal(1, tower.Geometry.NumGeometries);
            Assert.Equal("Polygon", tower.Geometry.GetGeometryN(0).GeometryType);
            // 100 ft × 0.3048 = 30.48 m.
            Assert.Equal(30.48, Convert.ToDouble(tower.Attributes["T7SF_HGTM"]), 2);
            Assert.Equal(50.0, Convert.ToDouble(tower.Attributes["T7SF_RADM"]), 2);
            Assert.Equal(((int)SurfaceFeatureType.KnifeEdgeObstruction).ToString(), ((string)tower.Attributes["T7SF_TYPE"]).Trim());
            Assert.Equal(((int)SurfaceFeatureType.Clutter).ToString(), ((string)town.Attributes["T7SF_TYPE"]).Trim());
            Assert.Equal("Town", ((string)town.Attributes["T7SF_DESC"]).Trim());

            // The circle of 200 m around the base point: about 0.0018 degrees of latitude each way.
            var centre = town.Geometry.Centroid;
            var env = town.Geometry.EnvelopeInternal;
            Assert.Equal(-85.4, centre.X, 4);
            Assert.Equal(34.6, centre.Y, 4);
            // 200 m each way over about 111000 m per degree gives a height of 400 / 111000 ≈
            // 0.0036 degrees.
            Assert.Equal(2 * 200 / 111000.0, env.Height, 4);
            // The tower circle has 360 or 361 points, depending on whether the closing point
            // repeats the first.
            Assert.InRange(tower.Geometry.NumPoints, 360, 361);
        }

        [Fact]
        public void EmptyMissingOrInvalidNamesDisableGenerateWithoutThrowing()
        {
            // No install is laid out here; the view model only needs files to exist, and the empty
            // file below is never read.
            Directory.CreateDirectory(_root);
            var dbf = Path.Combine(_root, "feat.dbf");
            File.WriteAllText(dbf, "");
            var vm = new SurfaceFeatureToShapefileVm();
            var raised = new List<string>();
            vm.PropertyChanged += (s, e) => raised.Add(e.PropertyName);

            Assert.False(vm.CanGenerate);
            vm.SurfaceFeatureFilename = "";
            Assert.False(vm.CanGenerate);
            vm.SurfaceFeatureFilename = Path.Combine(_root, "missing.dbf");
            // A source that does not exist leaves no default shapefile name.
            Assert.Null(vm.ShapefileFilename);
            Assert.False(vm.CanGenerate);

            // A name the user chose first stays; a name that is no file name disables Generate.
            vm.ShapefileFilename = Path.Combine(_root, "mine.shp");
            vm.SurfaceFeatureFilename = dbf;
            // A shapefile name set before the source is kept rather than replaced by the default.
            Assert.Equal(Path.Combine(_root, "mine.shp"), vm.ShapefileFilename);
            Assert.True(vm.CanGenerate);
            // An embedded null character makes the name invalid as a path.
            vm.ShapefileFilename = _root + "/bad\0name.shp";
            Assert.False(vm.CanGenerate);
            // A path ending in a separator names a folder, not a file.
            vm.ShapefileFilename = _root + Path.DirectorySeparatorChar;
            Assert.False(vm.CanGenerate);
            // At least one of these changes raised PropertyChanged for CanGenerate, which the view
            // needs in order to refresh the button.
            Assert.Contains("CanGenerate", raised);
        }
    }
}
