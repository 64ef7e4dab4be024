/*
 * Round-trips vector data: each test writes a file with ShapefileBuilder and reads it back through
 * the module's VectorSourceFactory or SurfaceFeatureSourceFactory. Together the tests cover field
 * types and precision, the .prj file, extents, bounding-box feature filters, CSV layers, and the
 * null results and exceptions for unknown, unreadable or missing files. WriteSquares is also used
 * by StudyShapefileTests to build named polygon areas. The builder's call order matters: Create,
 * then the fields, then the features. The .prj and the data can be read only after the builder is
 * disposed.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Shapefile;
using MitaTia.Tap7.Geo.Vector;
using Xunit;

namespace MitaTia.Tap7.Tests
{
    [Collection("Geo")]
    public class VectorTests
    {
        private readonly GeoFixture _fx;
        public VectorTests(GeoFixture fx) { _fx = fx; }

        /// <summary>
        /// Writes a polygon shapefile of squares (half-width h) around the given centres, named in field NAME.
        /// </summary>
        internal static string WriteSquares(GeoFixture fx, double h, params (string name, double x, double y)[] squares)
        {
            var path = fx.NewPath("areas.shp");
            using (var b = new ShapefileBuilder())
            {
                // Create must come first, because the field calls and feature calls work on the
                // layer it opens.
                b.Create("areas", ShapefileGeometry.Polygon, path);
                b.AddStringField("NAME", 8);
                foreach (var s in squares)
                    using (var f = b.CreateNewFeature())
                    {
                        f.SetField("NAME", s.name);
                        // The corners go top-left, top-right, bottom-right, bottom-left, and the
                        // list is left open. For example, h = 0.5 around (-100, 40) gives
                        // -100.5..-99.5 by 39.5..40.5.
                        f.SetPolygonGeometry(new List<IWgs84Point> {
                            new Wgs84Point(s.x - h, s.y + h), new Wgs84Point(s.x + h, s.y + h), new Wgs84Point(s.x + h, s.y - h), new Wgs84Point(s.x - h, s.y - h) });
                        f.Save();
                    }
            }
            return path;
        }

        [Fact]
        public void ShapefileBuilder_WritesPointFieldsAndPrj()
        {
            var path = _fx.NewPath("sites.shp");
            using (var b = new ShapefileBuilder())
            {
                b.Create("sites", ShapefileGeometry.Point, path);
                b.AddIntField("ID");
                // Width 10 with 2 decimals, so 12.3456 reads back as 12.35 (see below).
                b.AddRealField("HGT", 10, 2);
                b.AddStringField("NAME", 12);
                using (var f = b.CreateNewFeature())
                {
                    f.SetField("ID", 7);
                    f.SetField("HGT", 12.3456);
                    f.SetField("NAME", "tower");
                    f.SetPointGeometry(new Wgs84Point(-100.25, 40.5));
                    f.Save();
                }
                // Once a feature exists the schema is fixed, and adding a field throws.
                Assert.Throws<InvalidOperationException>(() => b.AddIntField("LATE"));
                using (var f = b.CreateNewFeature())
                {
                    // A field name the layer does not define is refused with
                    // InvalidOperationException.
                    Assert.Throws<InvalidOperationException>(() => f.SetField("NOPE", 1));
                    // Setting a polygon geometry on this Point layer, here with an empty vertex
                    // list, throws InvalidOperationException.
                    Assert.Throws<InvalidOperationException>(() => f.SetPolygonGeometry(new List<IWgs84Point>()));
                }
            }
            // The .prj file is checked only after the using block, once disposing the builder has
            // finished the files.
            Assert.Contains("WGS", File.ReadAllText(Path.ChangeExtension(path, "prj")));
            // Creating over the existing sites.shp throws ArgumentException instead of overwriting
            // it.
            Assert.Throws<ArgumentException>(() => new ShapefileBuilder().Create("sites", ShapefileGeometry.Point, path));

            using (var src = _fx.Module.VectorSourceFactory.CreateSource(path))
            {
                var layer = src.Layers.Single();
                Assert.Equal(VectorGeometryType.Point, layer.Schema.GeometryType);
                // The int, real and string fields come back as int, double and string, in the
                // order they were added.
                Assert.Equal(new[] { typeof(int), typeof(double), typeof(string) }, layer.Schema.FieldDefinitions.Select(d => d.FieldType));
                Assert.Equal(2, layer.Schema.FieldDefinitions[1].Precision);
                // With a single point, the extent's top-left X is that point's longitude.
                Assert.Equal(-100.25, layer.Extent.TopLeft.X_deg, 6);
                var feature = layer.Features.Single();
                Assert.Equal(7, feature.GetField("ID").GetValue(0));
                Assert.Equal(12.35, feature.GetField("HGT").GetValue(0.0), 6);
                Assert.Equal("tower", feature.GetField("NAME").GetValue(""));
            }
        }

        [Fact]
        public void ShapefileBuilder_WritesPolygonsAndLineLayers()
        {
            // Squares at -100 and -98 with half-width 0.5 span -100.5 to -97.5, so the layer is
            // 3.0 degrees wide.
            var polygons = WriteSquares(_fx, 0.5, ("A", -100, 40), ("B", -98, 40));
            var lines = _fx.NewPath("roads.shp");
            using (var b = new ShapefileBuilder())
            {
                // A Line layer with no features is still written, and it reads back as LineString.
                b.Create("roads", ShapefileGeometry.Line, lines);
                // "NAME_TOO_LONG" has 13 characters, more than the 10 that a dBase field name
                // allows, so the builder rejects it with ArgumentException.
                Assert.Throws<ArgumentException>(() => b.AddIntField("NAME_TOO_LONG"));
            }

            using (var src = _fx.Module.VectorSourceFactory.CreateSource(polygons))
            {
                var layer = src.Layers.Single();
                Assert.Equal(VectorGeometryType.Polygon, layer.Schema.GeometryType);
                Assert.Equal(3.0, layer.Extent.Width_deg, 6);
                Assert.Equal(new[] { "A", "B" }, layer.Features.Select(f => f.GetField("NAME").GetValue("")).ToArray());
                // This box spans -98.2..-97.9 by 39.9..40.2, which lies only within B
                // (-98.5..-97.5), so the filter drops A.
                layer.SetFeatureFilter(new GeoBoundingBox(new List<IWgs84Point> { new Wgs84Point(-98.2, 40.2), new Wgs84Point(-97.9, 39.9) }));
                Assert.Equal(new[] { "B" }, layer.Features.Select(f => f.GetField("NAME").GetValue("")).ToArray());
            }
            using (var src = _fx.Module.VectorSourceFactory.CreateSource(lines))
                Assert.Equal(VectorGeometryType.LineString, src.Layers.Single().Schema.GeometryType);
        }

        [Fact]
        public void VectorSource_ReadsCsvAndRejectsUnknownFiles()
        {
            var csv = _fx.NewPath("towers.csv");
            // The header row supplies the field names, and the layer takes its name from the file
            // name without the extension.
            File.WriteAllText(csv, "name,height\nalpha,30\nbeta,45\n");
            var f = _fx.Module.VectorSourceFactory;

            using (var src = f.CreateSource(csv))
            {
                var layer = src.Layers.Single();
                Assert.Equal("towers", layer.Name);
                Assert.Equal(new[] { "name", "height" }, layer.Schema.FieldDefinitions.Select(d => d.Name));
                // With an int default, GetValue returns the height column as 30 and 45.
                Assert.Equal(new[] { 30, 45 }, layer.Features.Select(x => x.GetField("height").GetValue(0)).ToArray());
                // Reading an unknown field from a CSV feature throws ArgumentException.
                Assert.Throws<ArgumentException>(() => layer.Features.First().GetField("width"));
                // The layer allows one live enumerator at a time, so a second GetEnumerator while
                // the first is still undisposed throws.
                using (layer.Features.GetEnumerator())
                    Assert.Throws<InvalidOperationException>(() => layer.Features.GetEnumerator());
                Assert.Equal(2, layer.Features.Count());        // the refused enumerator leaves the layer free
            }
            var txt = Path.ChangeExtension(csv, "txt");
            File.Copy(csv, txt);
            // An unrecognised extension gives null instead of an exception, even though the
            // content is the same CSV.
            Assert.Null(f.CreateSource(txt));
            var broken = _fx.NewPath("broken.shp");
            File.WriteAllText(broken, "not a shapefile");
            // A .shp file whose content cannot be read also gives null.
            Assert.Null(f.CreateSource(broken));
            // A path that does not exist throws FileNotFoundException instead of returning null.
            Assert.Throws<FileNotFoundException>(() => f.CreateSource(csv + ".shp"));
        }

        [Fact]
        public void SurfaceFeatureSource_ReadsFiltersAndEnumeratesFeatures()
        {
            // Fields as the surface feature converter writes them.
            var path = _fx.NewPath("obstructions.shp");
            using (var b = new ShapefileBuilder())
            {
                b.Create("obstructions", ShapefileGeometry.Point, path);
                // Real fields added without a width or precision take the builder's defaults.
                foreach (var name in new[] { "T7SF_LAT", "T7SF_LON", "T7SF_HGTM", "T7SF_RADM" }) b.AddRealField(name);
                b.AddStringField("T7SF_TYPE");
                b.AddStringField("T7SF_DESC");
                // The type codes 2, 3 and 9 give heights of 20, 30 and 90 m and the descriptions
                // sf2, sf3 and sf9.
                foreach (var (x, y, type) in new[] { (-100.0, 40.0, 2), (-99.0, 41.0, 3), (-98.0, 42.0, 9) })
                    using (var f = b.CreateNewFeature())
                    {
                        f.SetField("T7SF_LAT", y);
                        f.SetField("T7SF_LON", x);
                        f.SetField("T7SF_HGTM", 10.0 * type);
                        f.SetField("T7SF_RADM", 5.0);
                        f.SetField("T7SF_TYPE", type.ToString());
                        f.SetField("T7SF_DESC", "sf" + type);
                        f.SetPointGeometry(new Wgs84Point(x, y));
                        f.Save();
                    }
            }

            using (var sfs = _fx.Module.SurfaceFeatureSourceFactory.CreateSource())
            {
                // This overload takes a list of paths and returns true when all of them load.
                Assert.True(sfs.Create(new[] { path }));
                var all = sfs.ToList();
                // The features come back in file order, and codes 2, 3 and 9 are expected to map
                // to Clutter, Vegetation and KnifeEdgeObstruction.
                Assert.Equal(new[] { SurfaceFeatureType.Clutter, SurfaceFeatureType.Vegetation, SurfaceFeatureType.KnifeEdgeObstruction }, all.Select(s => s.Type).ToArray());
                Assert.Equal(-99.0, all[1].Centroid.X_deg);
                Assert.Equal(41.0, all[1].Centroid.Y_deg);
                Assert.Equal(30.0, all[1].Height_m);
                Assert.Equal("sf9", all[2].Description);

                // The box is -99.5..-97.5 by 40.5..41.5. Only (-99, 41) lies inside it; (-98, 42)
                // falls outside on latitude.
                Assert.True(sfs.SetFilter(new GeoBoundingBox(new List<IWgs84Point> { new Wgs84Point(-99.5, 41.5), new Wgs84Point(-97.5, 40.5) })));
                Assert.Equal(new[] { "sf3" }, sfs.Select(s => s.Description).ToArray());

                // The corner points (-101, 39) and (-99, 41) keep (-100, 40) and also (-99, 41),
                // which lies on the corner. So points on the boundary count as inside.
                Assert.True(sfs.SetFilter(new Wgs84Point(-101, 39), new Wgs84Point(-99, 41)));
                Assert.Equal(new[] { "sf2", "sf3" }, sfs.Select(s => s.Description).ToArray());

                // A source that has already been created refuses a second Create.
                Assert.Throws<InvalidOperationException>(() => sfs.Create(path));
            }
            var broken = _fx.NewPath("broken.shp");
            File.WriteAllText(broken, "not a shapefile");
            using (var sfs = _fx.Module.SurfaceFeatureSourceFactory.CreateSource())
                Assert.False(sfs.Create(new[] { broken }));     // and disposes without a null source
        }
    }
}
