/*
 * Builds a throwaway GDAL root in the temp folder and starts one GeoModule on it, so every test in
 * the "Geo" collection shares the same module and process environment. The root holds an empty
 * binary folder named for the process bitness, plus gdal-data with two small CSVs and a copied
 * proj.db. PATH is read just before Initialize so tests can compare it with what Initialize leaves
 * behind. The grid writers place each file in its own fresh subfolder with its sidecars, and
 * Dispose removes the whole tree.
 */
using System;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Tests
{
    /// <summary>
    /// One GeoModule for the whole run, set up the way a host with its own GDAL install does it:
    /// GdalRootPath holds the binary folder and gdal-data (a small gcs.csv and pcs.csv, and a copy of this machine's
    /// proj.db).
    /// </summary>
    public class GeoFixture : IDisposable
    {
        public const string WgsPrj = "GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]]";

        public GeoFixture()
        {
            // A GUID in the folder name keeps concurrent runs from sharing or deleting each
            // other's files.
            Root = Path.Combine(Path.GetTempPath(), "tap7geo_" + Guid.NewGuid().ToString("N"));
            // The folder stays empty; GeoModuleTests expects this path to be first on PATH after
            // Initialize.
            Directory.CreateDirectory(Path.Combine(Root, Environment.Is64BitProcess ? "x64" : "x86"));
            var data = Directory.CreateDirectory(Path.Combine(Root, "gdal-data")).FullName;
            // The blank line between the rows is deliberate; the descriptor test expects exactly
            // NAD27 and WGS 84, so the reader has to skip it.
            File.WriteAllText(Path.Combine(data, "gcs.csv"),
                "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,DATUM_CODE\n4267,\"NAD27\",6267\n\n4326,\"WGS 84\",6326\n");
            // Of these two rows, the descriptor test expects only 32617 to come back, so 32600
            // serves as the code that must be dropped.
            File.WriteAllText(Path.Combine(data, "pcs.csv"),
                "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,UOM_CODE\n32617,\"WGS 84 / UTM zone 17N\",9001\n32600,\"WGS 84 / UTM zone N\",9001\n");
            // This has to be read before Initialize, which later points PROJ_LIB at the copy made
            // below. First throws InvalidOperationException when no candidate folder holds
            // proj.db, so without a PROJ install the fixture cannot be built.
            var projData = new[] { Environment.GetEnvironmentVariable("PROJ_DATA"), Environment.GetEnvironmentVariable("PROJ_LIB"), "/usr/share/proj" }
                .First(d => !string.IsNullOrEmpty(d) && File.Exists(Path.Combine(d, "proj.db")));
            var projShare = Directory.CreateDirectory(Path.Combine(data, "proj", "share")).FullName;
            File.Copy(Path.Combine(projData, "proj.db"), Path.Combine(projShare, "proj.db"));

            // This is captured before Initialize so the PATH test can check the old entries after
            // the prepended folder.
            PathBefore = Environment.GetEnvironmentVariable("PATH");
            Module = new GeoModule();
            // The Uri ends in a separator, the usual form for a Uri that names a folder.
            Module.Initialize(new DevApplicationSettings { GdalRootPath = new Uri(Root + Path.DirectorySeparatorChar) });
        }

        public string Root { get; }
        public string PathBefore { get; }
        public GeoModule Module { get; }

        /// <summary>
        /// Each call makes a new subfolder, so two tests can use the same file name and each grid's
        /// .hdr and .prj sit alone beside it.
        /// </summary>
        public string NewPath(string name)
        {
            var dir = Directory.CreateDirectory(Path.Combine(Root, Guid.NewGuid().ToString("N"))).FullName;
            return Path.Combine(dir, name);
        }

        /// <summary>
        /// A float grid with an ESRI .hdr, its rows north to south, the upper-left corner at (x0, y0).
        /// </summary>
        public string WriteFlt(string name, double x0, double y0, double cell, float[,] rows, string prj)
        {
            var path = NewPath(name + ".flt");
            int nrows = rows.GetLength(0), ncols = rows.GetLength(1);
            // foreach on a 2-D array walks it row by row, so the floats go out north to south and
            // west to east. BinaryWriter writes them little-endian, which matches LSBFIRST.
            using (var w = new BinaryWriter(File.Create(path)))
                foreach (var v in rows) w.Write(v);
            // The header stores the lower-left corner, so y0 minus nrows * cell is used; for
            // example, 4 rows of 0.01 from 40.04 gives 40.00. Invariant formatting keeps the
            // decimal point in any culture.
            File.WriteAllText(Path.ChangeExtension(path, "hdr"), FormattableString.Invariant(
                $"ncols {ncols}\nnrows {nrows}\nxllcorner {x0}\nyllcorner {y0 - nrows * cell}\ncellsize {cell}\nNODATA_value -9999\nbyteorder LSBFIRST\n"));
            // Callers that need a grid without a projection delete this sidecar afterwards.
            File.WriteAllText(Path.ChangeExtension(path, "prj"), prj);
            return path;
        }

        /// <summary>
        /// An ESRI ASCII grid of class codes, the upper-left corner at (x0, y0).
        /// </summary>
        public string WriteAsc(string name, double x0, double y0, double cell, int[,] rows)
        {
            var path = NewPath(name + ".asc");
            int nrows = rows.GetLength(0), ncols = rows.GetLength(1);
            // The no-data value 255 makes any cell written as 255 read back as no-data.
            var text = FormattableString.Invariant($"ncols {ncols}\nnrows {nrows}\nxllcorner {x0}\nyllcorner {y0 - nrows * cell}\ncellsize {cell}\nNODATA_value 255\n");
            for (var r = 0; r < nrows; r++)
                text += string.Join(" ", Enumerable.Range(0, ncols).Select(c => rows[r, c])) + "\n";
            File.WriteAllText(path, text);
            // ASCII grids always get the WGS 84 projection, whatever the caller's data.
            File.WriteAllText(Path.ChangeExtension(path, "prj"), WgsPrj);
            return path;
        }

        public void Dispose()
        {
            // An IOException while deleting is ignored so teardown cannot fail the run; other
            // exceptions still propagate.
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Every class marked [Collection("Geo")] receives this one fixture, and xUnit runs tests of
    /// the same collection one at a time. That matters because Initialize changes process-wide
    /// variables.
    /// </summary>
    [CollectionDefinition("Geo")]
    public class GeoCollection : ICollectionFixture<GeoFixture> { }
}
