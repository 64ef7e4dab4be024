/*
 * Builds a throwaway install of the older program under a fresh temp folder, points the registry
 * at it, sets the GDAL environment and initialises a GeoModule, once for the whole test
 * collection. The constructor's order matters. The registry path must be redirected before any
 * registry write. PROJ_LIB must be read before SetRuntimeEnvironment replaces it, and PATH must be
 * saved before that call changes it. WriteTask then writes task, E- and A-files into WORK, the
 * static helpers write and read DBF tables, and Dispose removes everything under Root.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DotNetDBF;
using Microsoft.Win32;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Tap6Compatibility.Tests
{
    /// <summary>
    /// An install folder of the older version laid out as its installer leaves it (WORK, FileScript, LULC, ANTENNAS,
    /// SURFACE, gdal with its data, SWDefaults.ini), the App Paths key that points at it, and the GDAL environment and
    /// GeoModule set up the way the study program does it. Mono keeps HKLM under MONO_REGISTRY_PATH: this run's own folder.
    /// </summary>
    public class Tap6Install : IDisposable
    {
        /// <summary>
        /// Prefix for Registry.SetValue; a program file name such as swtap32.exe is appended to it
        /// to form the full key.
        /// </summary>
        public const string AppPaths = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\";

        public Tap6Install()
        {
            // A GUID suffix keeps concurrent or leftover runs from sharing a folder.
            Root = Path.Combine(Path.GetTempPath(), "tap6_" + Guid.NewGuid().ToString("N"));
            // Set before any Registry call, so on Mono the HKLM writes below land inside this
            // run's folder.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"));
            Folder = Path.Combine(Root, "TAP6");
            foreach (var d in new[] { "WORK", "FileScript", "LULC", "ANTENNAS", "SURFACE", "DEM", "NLCD" })
                Directory.CreateDirectory(Path.Combine(Folder, d));
            // Only the folder for the current bitness is created; EnvironmentTests expects PATH to
            // start with it.
            Directory.CreateDirectory(Path.Combine(Folder, "gdal", Environment.Is64BitProcess ? "x64" : "x86"));
            var data = Path.Combine(Folder, "gdal", "gdal-data");
            Directory.CreateDirectory(Path.Combine(data, "proj", "share"));
            // Minimal coordinate system tables in the gdal-data folder; pcs.csv holds only its
            // header row.
            File.WriteAllText(Path.Combine(data, "gcs.csv"),
                "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,DATUM_CODE\n4267,\"NAD27\",6267\n4269,\"NAD83\",6269\n4326,\"WGS 84\",6326\n");
            File.WriteAllText(Path.Combine(data, "pcs.csv"), "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,UOM_CODE\n");
            // Takes the first of PROJ_DATA, PROJ_LIB and /usr/share/proj that holds proj.db. First
            // throws InvalidOperationException when none does, which fails the whole collection.
            // This must run before SetRuntimeEnvironment overwrites PROJ_LIB.
            var proj = new[] { Environment.GetEnvironmentVariable("PROJ_DATA"), Environment.GetEnvironmentVariable("PROJ_LIB"), "/usr/share/proj" }
                .First(d => !string.IsNullOrEmpty(d) && File.Exists(Path.Combine(d, "proj.db")));
            File.Copy(Path.Combine(proj, "proj.db"), Path.Combine(data, "proj", "share", "proj.db"));
            // Dir1 ends with a slash and Dir2 names a folder that is never created.
            File.WriteAllText(Path.Combine(Folder, "SWDefaults.ini"),
                "[Land Use]\nUseNlcd=1\nUseModis=1\nUseLUdata=0\nNLCD2006_Open_Water=50\nNLCD2006_Deciduous_Forest=41\nNLCD2006_Mixed_Forest=41\n"
                + "MODIS2012_Water=50\nMODIS2012_Mixed_Forest=43\nMODIS2012_Savannas=30\n[LULC Directories]\nDir1=" + Path.Combine(Folder, "NLCD") + "/\nDir2=" + Path.Combine(Folder, "none") + "\n");

            // Empty placeholder files. The index below also lists gone.flt, which is never
            // written. Its far.flt box lies far from the others, and b.flt's box covers only part
            // of a.flt's.
            foreach (var f in new[] { "a.flt", "b.flt", "c.xyz", "far.flt" }) File.WriteAllText(Path.Combine(Folder, "DEM", f), "");
            var dem = Path.Combine(Folder, "DEM");
            WriteDbf(Path.Combine(Folder, "FileScript", "swsrcidx.dbf"), new[] { Char("SOURCEPATH", 200), Char("SOURCEFILE", 40), Num("WLON"), Num("ELON"), Num("SLAT"), Num("NLAT") },
                new object[] { dem, "a.flt", -86.0, -85.0, 34.0, 35.0 }, new object[] { dem, "gone.flt", -86.0, -85.0, 34.0, 35.0 },
                new object[] { dem, "c.xyz", -86.0, -85.0, 34.0, 35.0 }, new object[] { dem, "far.flt", -100.0, -99.0, 40.0, 41.0 },
                new object[] { dem, "b.flt", -85.45, -85.0, 34.0, 34.45 });
            // URBAN has two frequency bands; a lower-case urban row carries a different code and
            // values; RURAL shares URBAN's upper band.
            WriteDbf(Path.Combine(Folder, "LULC", "swlulcdb.dbf"), new[] { Char("TEMPLATE", 20), Num("FREQLOW"), Num("FREQHIGH"), Num("LULCCODE"), Num("DBLOSS"), Num("OKAREA"), Num("OKSTREET") },
                new object[] { "URBAN", 30.0, 300.0, 41.0, 5.0, 0.0, 0.0 }, new object[] { "URBAN", 300.0, 1000.0, 41.0, 8.0, 0.0, 0.0 },
                new object[] { "urban", 300.0, 1000.0, 50.0, 1.0, 2.0, 3.0 }, new object[] { "RURAL", 300.0, 1000.0, 41.0, 20.0, 0.0, 0.0 });

            // The App Paths entry that the environment lookups read to find the install folder.
            Registry.SetValue(AppPaths + "swtap32.exe", "Path", Folder);
            // Saved before SetRuntimeEnvironment, which rewrites PATH; EnvironmentTests compares
            // against this value.
            PathBefore = Environment.GetEnvironmentVariable("PATH");
            // The callback throws whatever exception it is handed, so a setup failure fails the
            // fixture.
            GdalTap6.SetRuntimeEnvironment(false, e => throw e);
            Geo = new GeoModule();
            // Initialised only after the GDAL and PROJ variables are in place.
            Geo.Initialize(null);
        }

        public string Root { get; }
        public string Folder { get; }
        public string Work => Path.Combine(Folder, "WORK");
        public string PathBefore { get; }
        public GeoModule Geo { get; }

        /// <summary>Writes T&lt;id&gt;.ini, E&lt;id&gt;.ini and A&lt;id&gt;.ini into WORK; a section given in <paramref name="sections"/> replaces the default one, a bare header drops it.</summary>
        public string WriteTask(int id, string taskType, params string[] sections)
        {
            // T-file name from the id, e.g. 101 → T0000101.ini; the E- and A-files below replace
            // only its first letter.
            var name = Tap6Task.TaskIniFilenameFromTaskId(id);
            var defaults = new List<string>
            {
                "[TASK]\ntask id=" + id + "\ntask type=" + taskType + "\ntask desc=Study " + id + "\ntask summary=Summary " + id,
                "[eff curvature]\nk-value=1.333",
                "[facility data]\nfac_elv=100\nfac_elvun=ft\ndeclat=34.5\ndeclon=-85.5\nFAC_DATUM=NAD 83\ntx_a1agl=30\ntx_a1aglun=m\n"
                + "tx_a1orien=90\ntx_a1etilt=0\ntx_a1mtilt=0\ntx_a1mdir=0\ntx_a1invrt=0\ntx_a1erp=100\ntx_a1erpun=W\ntx_freqmhz=450\n"
                + "tx_a1gain=3\ntx_a1gnun=dBd\nFAC_DESC=Hill\nfac_elmode=calc",
                "[Propagation Model]\nmodel=Egli",
                "[Mobile Data]\nTX_A1AGL=6\nTX_A1AGLUN=ft\nMOB_RXREF=AGL\nRX_A1FLD=39\nRX_A1FLDUN=dBu",
                "[Land Use]\nInclude LUC=1\nLUC Template=URBAN",
                "[Obstruction Files]\nUse Files=0",
                "[Elevation Data]\nELX_INT=FCC",
                "[Field Dis]\nStep=0.5\nStep Units=km\nEnd Only=0",
            };
            // Each override is matched to a default section by its header, case-insensitively. A
            // bare header removes that default, an unknown header is appended, and otherwise the
            // default is replaced. A bare header must name a default section, or RemoveAt(-1)
            // throws.
            foreach (var s in sections)
            {
                var head = s.Substring(0, s.IndexOf(']') + 1);
                var i = defaults.FindIndex(d => d.StartsWith(head, StringComparison.OrdinalIgnoreCase));
                if (s == head) defaults.RemoveAt(i); else if (i < 0) defaults.Add(s); else defaults[i] = s;
            }
            var path = Path.Combine(Work, name);
            File.WriteAllText(path, string.Join("\n", defaults) + "\n");
            // Two radials: 180° for 2 km and 360° for 1 mile, both with a 0.10 km step, each
            // ending at the latitude and longitude given last.
            File.WriteAllText(Path.Combine(Work, "E" + name.Substring(1)),
                "[Elevation Data]\nnumpaths=2\nPath1=1|1|1|180.00|0.10|km|2.00|km|34.48200000|-85.50000000\n"
                + "Path2=1|1|2|360.00|0.10|km|1.00|Mi|34.51450000|-85.50000000\n");
            // Default pattern: horizontal records every 90° and vertical records at -10°, 0° and
            // 10°, each written as index|angle|gain.
            File.WriteAllText(Path.Combine(Work, "A" + name.Substring(1)),
                "[antenna data]\ntx_a1gain=3\ntx_a1gnun=dBd\nhrec1=1|0|0\nhrec2=2|90|-10\nhrec3=3|180|-20\nhrec4=4|270|-10\n"
                + "vrec1=1|-10|-6\nvrec2=2|0|0\nvrec3=3|10|-6\n");
            return path;
        }

        public static DBFField Char(string name, int length) => new DBFField(name, NativeDbType.Char, length);
        /// <summary>
        /// Numeric fields are 15 characters wide with 6 decimals.
        /// </summary>
        public static DBFField Num(string name) => new DBFField(name, NativeDbType.Numeric, 15, 6);

        public static void WriteDbf(string path, DBFField[] fields, params object[][] rows)
        {
            using (var w = new DBFWriter(path))
            {
                w.Fields = fields;
                // Each row's values follow the field order; disposing the writer completes the
                // file.
                foreach (var r in rows) w.WriteRecord(r);
            }
        }

        public static List<object[]> ReadDbf(string path, out DBFField[] fields)
        {
            var rows = new List<object[]>();
            using (var s = File.OpenRead(path))
            using (var r = new DBFReader(s))
            {
                // Fields are read before any record; NextRecord returns null after the last
                // record, which ends the loop.
                fields = r.Fields;
                object[] rec;
                while ((rec = r.NextRecord()) != null) rows.Add(rec);
            }
            return rows;
        }

        public void Dispose()
        {
            // An IOException during deletion, such as a file still held open, is ignored so
            // disposal does not fail the run.
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// xUnit creates one Tap6Install for all classes in the Tap6 collection and disposes it after
    /// them. Classes in one collection do not run in parallel, and these tests need that because
    /// they change the registry, the environment and shared files.
    /// </summary>
    [CollectionDefinition("Tap6")]
    public class Tap6Collection : ICollectionFixture<Tap6Install> { }
}
