/*
 * Checks the results DBF that Tap6ResultsDbfWriter writes into WORK, and the conversion of a
 * surface-feature DBF into a shapefile. Tasks come from the fixture's WriteTask and are parsed
 * through Read. The written files are read back with Tap6Install.ReadDbf. The converted shapefile
 * is then loaded through the GeoModule's surface feature source and used as a study boundary.
 */
using System;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;
using Xunit;

namespace MitaTia.Tap7.Tap6Compatibility.Tests
{
    /// <summary>Job 7: the R&lt;id&gt;.DBF results table and surface-feature DBF to shapefile.</summary>
    [Collection("Tap6")]
    public class OutputTests
    {
        private readonly Tap6Install _fx;
        public OutputTests(Tap6Install fx) { _fx = fx; }

        /// <summary>
        /// Parses a task file with the fixture GeoModule's spatial reference factory, as every test
        /// here does.
        /// </summary>
        private Tap6Task Read(string path) => new Tap6Task(path, _fx.Geo.SpatialReferenceFactory);

        [Fact]
        public void ResultsDbf_StartsWithTheSiteAndReadsBack()
        {
            var task = Read(_fx.WriteTask(201, "Threshold (Radial)"));
            using (var w = new Tap6ResultsDbfWriter(task, _fx.Work, true))
            {
                // This ten-value overload carries no description; the writer fills the RDB_DESC
                // column itself, which is why the index list below skips column 3.
                w.WriteResult(1.5, 41, 250.25, 34.51, -85.5, 0.0, 1000.0, 42.5, 0, 0);
                Assert.Equal(Path.Combine(_fx.Work, "R0000201.DBF"), w.DbfPath);
            }
            // Read only after the writer is disposed, so the file is complete on disk.
            var rows = Tap6Install.ReadDbf(Path.Combine(_fx.Work, "R0000201.DBF"), out var fields);

            Assert.Equal(new[] { "RDB_LULOSS", "RDB_LUCODE", "RDB_ELV", "RDB_DESC", "RDB_LAT", "RDB_LON", "RDB_AZ", "RDB_DIS", "RDB_VAL", "RDB_WRNLVL", "RDB_WRNING" },
                fields.Select(f => f.Name));
            Assert.Equal(2, rows.Count);
            // With true the writer starts with a site row: its description ends in the FAC_DESC
            // value Hill, and its elevation is the default fac_elv of 100 ft converted to 30.48 m.
            Assert.Equal("TX SITHill", rows[0][3]);
            Assert.Equal(30.48, Convert.ToDouble(rows[0][2]), 4);
            Assert.Equal("EG RAD", rows[1][3]);
            // Indices 0-2 and 4-10 map the ten values, in call order, onto every column except
            // RDB_DESC.
            Assert.Equal(new[] { 1.5, 41, 250.25, 34.51, -85.5, 0, 1000, 42.5, 0, 0 },
                new[] { 0, 1, 2, 4, 5, 6, 7, 8, 9, 10 }.Select(i => Convert.ToDouble(rows[1][i])).ToArray());

            // With false the existing file is kept and the new row is appended after the two rows
            // already there.
            using (var w = new Tap6ResultsDbfWriter(task, _fx.Work, false))
                w.WriteResult(0.0, 0, 1.0, "appended", 34.5, -85.5, 90.0, 10.0, 1.0, 1, 7);
            rows = Tap6Install.ReadDbf(Path.Combine(_fx.Work, "R0000201.DBF"), out fields);
            Assert.Equal(new[] { "TX SITHill", "EG RAD", "appended" }, rows.Select(r => r[3]));

            var tile = Read(_fx.WriteTask(202, "Threshold (Tile)", "[Elevation Data]\nELX_INT=FCC\nelt_nlat=34.6\nelt_slat=34.4\nelt_wlon=-85.6\n"
                + "elt_elon=-85.4\nelt_nss=100\nelt_nssun=m\nelt_ews=100\nelt_ewsun=m\nelt_els=30\nelt_elsun=m"));
            // The same Egli model on a tile task gives a TIL suffix where the radial task gave
            // RAD.
            using (var w = new Tap6ResultsDbfWriter(tile, _fx.Work, true))
                Assert.Equal("EG TIL", w.RecordDescription);
            // A missing output folder fails at construction, before any result is written.
            Assert.Throws<DirectoryNotFoundException>(() => new Tap6ResultsDbfWriter(task, Path.Combine(_fx.Work, "none"), true));
        }

        [Fact]
        public void SurfaceFeatures_BecomeCirclesInTheT7ShapefileThatTheStudyReads()
        {
            var dbf = Path.Combine(_fx.Folder, "SURFACE", "bldg.dbf");
            // B1 is a WGS84 feature with its height in feet, B2 has a null OBS_HGT, and B3 uses
            // NAD27 with a km radius and filled OBS_CALC and OBS_LULC.
            Tap6Install.WriteDbf(dbf, new[]
                {
                    Tap6Install.Char("OBS_ID", 10), Tap6Install.Num("OBS_LAT"), Tap6Install.Num("OBS_LON"), Tap6Install.Char("OBS_DATUM", 10),
                    Tap6Install.Num("OBS_BASE"), Tap6Install.Char("OBS_BASEUN", 4), Tap6Install.Num("OBS_HGT"), Tap6Install.Char("OBS_HGTUN", 4),
                    Tap6Install.Num("OBS_RADIUS"), Tap6Install.Char("OBS_RADUN", 4), Tap6Install.Char("OBS_TYPE", 10), Tap6Install.Char("OBS_DESC", 20),
                    Tap6Install.Char("OBS_CALC", 4), Tap6Install.Char("OBS_LULC", 4),
                },
                new object[] { "B1", 34.5, -85.5, "WGS84", 0.0, "m", 100.0, "ft", 500.0, "m", "Clutter", "town", null, null },
                new object[] { "B2", 34.6, -85.6, "NAD27", 0.0, "m", null, "ft", 50.0, "m", "Veg", "no height", null, null },
                new object[] { "B3", 34.7, -85.7, "NAD27", 0.0, "m", 20.0, "m", 0.1, "km", "Knife", "ridge", "Y", "41" });
            var shp = Tap6SurfaceFeatureToShapefileConverter.Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(dbf);

            Assert.Equal(Path.Combine(_fx.Folder, "SURFACE", "bldg_t7.shp"), shp);
            // The first conversion writes the shapefile; repeating it with false returns false now
            // that the output exists.
            Assert.True(Tap6SurfaceFeatureToShapefileConverter.Convert(dbf, true, _fx.Geo.SpatialReferenceFactory));
            Assert.False(Tap6SurfaceFeatureToShapefileConverter.Convert(dbf, false, _fx.Geo.SpatialReferenceFactory));
            var rows = Tap6Install.ReadDbf(Path.ChangeExtension(shp, "dbf"), out var fields);
            // B2, the row without a height, does not reach the shapefile.
            Assert.Equal(new[] { "B1", "B3" }, rows.Select(r => r[0]));
            Assert.Equal("town", rows[0][Array.FindIndex(fields, f => f.Name == "T7SF_DESC")]);
            Assert.Equal("41", rows[1][Array.FindIndex(fields, f => f.Name == "OBS_LULC")]);

            using (var source = _fx.Geo.SurfaceFeatureSourceFactory.CreateSource())
            {
                Assert.True(source.Create(new[] { shp }));
                var features = source.ToList();
                Assert.Equal(new[] { SurfaceFeatureType.Clutter, SurfaceFeatureType.KnifeEdgeObstruction }, features.Select(f => f.Type).ToArray());
                // B1's 100 ft becomes 30.48 m; below, B3's 0.1 km radius becomes 100 m.
                Assert.Equal(30.48, features[0].Height_m, 6);
                Assert.Equal(500.0, features[0].Radius_m, 6);
                Assert.Equal(100.0, features[1].Radius_m, 6);
                Assert.Equal(34.5, features[0].Centroid.Latitude_deg, 6);
                // B3 is in NAD27, so its centroid moves off -85.7 through the datum shift, yet it
                // still matches when both values are rounded to two decimals.
                Assert.NotEqual(-85.7, features[1].Centroid.Longitude_deg, 6);
                Assert.Equal(-85.7, features[1].Centroid.Longitude_deg, 2);
            }

            // the circles serve as the boundary of a bounded tile study
            var task = Read(_fx.WriteTask(203, "Threshold (Radial)", "[Quick Coverage]\nTileBoundarySHP=1|" + shp + "|B1|OBS_ID"));
            // TileBoundarySHP here is flag|shapefile|B1|OBS_ID; with the flag at 1, the circle of
            // the feature whose OBS_ID is B1 bounds the study.
            var filter = task.StudyPointFilter;
            // 34.501 lies about 111 m north of B1's centre, inside its 500 m radius; 34.51 is
            // about 1.1 km away and outside it.
            Assert.True(filter.Include(new Wgs84Point(-85.5, 34.501)));
            Assert.False(filter.Include(new Wgs84Point(-85.5, 34.51)));
            // With the flag at 0 the boundary is ignored and the filter includes every point.
            Assert.IsType<MitaTia.Tap7.Study.AllStudyPointFilter>(Read(_fx.WriteTask(204, "Threshold (Radial)", "[Quick Coverage]\nTileBoundarySHP=0|" + shp + "|B1|OBS_ID")).StudyPointFilter);
        }
    }
}
