/*
 * Checks the Tap6 compatibility readers against files in a shared installation fixture: the
 * land-use settings ini, the code maps between NLCD, MODIS and Anderson classes, the elevation and
 * land-cover file lists for an extent, and the land-use loss template. The fixture supplies
 * Folder, Root and Geo. The Collection attribute puts these tests in one xUnit collection, so they
 * share that fixture and do not run in parallel with each other. Tests that change files on disk
 * either write new ones or move the changed ones back in a finally block.
 */
using System;
using System.IO;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Tap6Compatibility.Tests
{
    /// <summary>Jobs 4-6: SWDefaults.ini land-use maps, the elevation and land-cover file lists, the LULC loss template.</summary>
    [Collection("Tap6")]
    public class DataTests
    {
        private readonly Tap6Install _fx;
        public DataTests(Tap6Install fx) { _fx = fx; }

        /// <summary>
        /// Builds a box from its north-west corner (w, n) and its south-east corner (e, s).
        /// </summary>
        private static GeoBoundingBox Box(double w, double n, double e, double s)
        {
            var b = new GeoBoundingBox(new Wgs84Point(w, n));
            b.Add(new Wgs84Point(e, s));
            return b;
        }

        [Fact]
        public void SwDefaults_MapsNlcdAndModisToAndersonAndKeepsExistingFolders()
        {
            var sw = new Tap6SwDefaultsIni(_fx.Folder, "user");

            Assert.True(sw.UseNlcd);
            Assert.True(sw.UseModis);
            Assert.False(sw.UseSwLulc);
            Assert.Equal(50, sw.NlcdToAnderson[11]);
            Assert.Equal(41, sw.NlcdToAnderson[43]);
            Assert.Equal(11, sw.AndersonToNlcd[50]);
            Assert.Equal(43, sw.ModisToAnderson[5]);
            Assert.Equal(11, sw.ModisToNlcd[0]);
            Assert.Equal(255, sw.ModisToNlcd[9]);
            Assert.Equal(new[] { Path.Combine(_fx.Folder, "NLCD") }, sw.Dirs);

            // The encoding is built from the ini's NLCD-to-Anderson map, so the conversions
            // asserted next follow the map values checked above, and a blank scheme name throws.
            var enc = new AndersonLulcEncoding("NLCD", typeof(Nlcd2011LandCoverClassification), sw.NlcdToAnderson);
            Assert.Equal("NLCD", enc.SchemeName);
            Assert.Equal(50, enc.ToNlcd2011(11));
            Assert.Equal(11, enc.FromNlcd2011(50));
            Assert.Equal(41, enc.FromNlcd2011(41));
            Assert.Equal(0, enc.ToNlcd2011(99));
            Assert.Equal("OpenWater", enc.ToDisplayable(11));
            Assert.Throws<ArgumentException>(() => new AndersonLulcEncoding(" ", typeof(Nlcd2011LandCoverClassification), sw.NlcdToAnderson));
        }

        [Fact]
        public void SwDefaults_BuiltInMapsWithoutKeysAndNoneWhenBothAreOff()
        {
            var ini = Path.Combine(_fx.Root, "defaults.ini");
            // Each constructor reads the ini right after it is written, which is what lets the
            // same path be reused for the second case.
            File.WriteAllText(ini, "[Land Use]\nUseNlcd=1\nUseModis=0\n");
            var builtIn = new Tap6SwDefaultsIni(ini);
            // With both land-use sources off, the map stays empty and no folders are listed even
            // though a mapping key is present.
            File.WriteAllText(ini, "[Land Use]\nUseNlcd=0\nUseModis=0\nNLCD2006_Open_Water=50\n");
            var off = new Tap6SwDefaultsIni(ini);

            // With no mapping keys in the file, the built-in tables supply these values.
            Assert.Equal(50, builtIn.NlcdToAnderson[11]);
            Assert.Equal(62, builtIn.NlcdToAnderson[95]);
            Assert.Equal(50, builtIn.ModisToAnderson[0]);
            Assert.Empty(off.NlcdToAnderson);
            Assert.Empty(off.Dirs);
            Assert.Throws<FileNotFoundException>(() => new Tap6SwDefaultsIni(ini + ".gone"));
            Assert.Throws<FileNotFoundException>(() => new Tap6SwDefaultsIni(Path.Combine(_fx.Root, "nowhere"), "user"));
        }

        [Fact]
        public void ElevationIndex_ListsExistingSupportedFilesThatMeetTheExtent()
        {
            // Only files that exist, are supported by the elevation factory and meet the extent
            // are listed; a box farther north-west yields a single file.
            var list = Tap6ElevationIndex.GetElevationFileList(Box(-85.6, 34.6, -85.4, 34.4), _fx.Geo.ElevationSourceFactory);

            Assert.Equal(new[] { Path.Combine(_fx.Folder, "DEM", "a.flt"), Path.Combine(_fx.Folder, "DEM", "b.flt") }, list);
            Assert.Single(Tap6ElevationIndex.GetElevationFileList(Box(-85.9, 34.9, -85.8, 34.8), _fx.Geo.ElevationSourceFactory));
        }

        [Fact]
        public void NlcdAndModis_FindTheTilesOfTheExtentInTheLandCoverFolders()
        {
            var nlcd = Path.Combine(_fx.Folder, "NLCD");
            Directory.CreateDirectory(Path.Combine(nlcd, "n35w086"));
            // The files are empty, so the lists depend only on names and folders: the n35w086
            // tiles in the top folder and its subfolder match the extent, the n36w086 tile does
            // not, and only one of the two MODIS files is expected.
            foreach (var f in new[] { "nlcd2011_n35w086.tif", Path.Combine("n35w086", "nlcd2006_n35w086.tif"), "nlcd2011_n36w086.tif", "MCD12Q1_TS1516.tif", "MCD12Q1_TS1718.tif" })
                File.WriteAllText(Path.Combine(nlcd, f), "");
            var sw = new Tap6SwDefaultsIni(_fx.Folder, "user");
            var extent = Box(-85.6, 34.6, -85.4, 34.4);

            Assert.Equal(new[] { Path.Combine(nlcd, "nlcd2011_n35w086.tif"), Path.Combine(nlcd, "n35w086", "nlcd2006_n35w086.tif") }, Tap6Nlcd.GetLulcFileList(sw, extent));
            Assert.Equal(new[] { Path.Combine(nlcd, "MCD12Q1_TS1516.tif") }, Tap6Modis.GetLulcFileList(sw, extent));
            // Tiles are named by the northern and western whole degree they touch and listed north
            // to south, then west to east. Latitudes 34.1 to 35.5 give n35 and n36, and longitudes
            // -97.5 to -96.2 give w098 and w097.
            Assert.Equal(new[] { "n36w098", "n36w097", "n35w098", "n35w097" }, Tap6Nlcd.Create1X1DegTileNameList(Box(-97.5, 35.5, -96.2, 34.1)));
            Assert.Equal(new[] { "ML3132", "KJ3132" }, Tap6Modis.CreateTileNameList(Box(0.5, -15.5, 1.5, -16.5)));
        }

        [Fact]
        public void LulcLossTable_TakesTheTemplateRowsOfTheFrequencyAndGivesZeroWithoutTemplateFile()
        {
            var sw = new Tap6SwDefaultsIni(_fx.Folder, "user");
            // Rows are picked by environment name and frequency: 450 and 100 give different losses
            // for code 41, the name matches regardless of case, and a code absent from the
            // template gives 0.
            var table = new Tap6LulcLossTable(sw, "Urban", 450.0);

            Assert.Equal(8.0, table.LookupLoss_dB(41));
            Assert.Equal(1.0, table.LookupLoss_dB(50));
            Assert.Equal(2.0, table.LookupOkAreaLoss_db(50));
            Assert.Equal(3.0, table.LookupOkStreetLoss_db(50));
            Assert.Equal(0.0, table.LookupLoss_dB(21));
            Assert.Equal(5.0, new Tap6LulcLossTable(sw, "URBAN", 100.0).LookupLoss_dB(41));

            var template = Path.Combine(_fx.Folder, "LULC", "swlulcdb.dbf");
            // Moving the template aside shows that a missing template gives zero loss; the finally
            // block moves it back so later tests in the collection still find it.
            File.Move(template, template + ".away");
            try
            {
                Assert.Equal(0.0, new Tap6LulcLossTable(sw, "URBAN", 450.0).LookupLoss_dB(41));
            }
            finally
            {
                File.Move(template + ".away", template);
            }
        }
    }
}
