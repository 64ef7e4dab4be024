/*
 * Builds a throwaway install folder of the older version under the temp directory and registers it
 * through the App Paths key. The Mono registry is redirected into that same folder. It also
 * initializes GDAL and a GeoModule once. xUnit shares one instance across every class in the
 * "Tap6" collection, and those tests write their own task files through WriteTask. Dispose removes
 * the whole tree. Reporter collects status messages and exception chains as text for assertions.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using DotNetDBF;
using Microsoft.Win32;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility;
using Ookii.CommandLine;
using Xunit;

namespace Tap6Accel.Tests
{
    /// <summary>
    /// An install folder of the older version (WORK, FileScript\swsrcidx.dbf indexing a small elevation grid, gdal with
    /// its data, SWDefaults.ini, SWHDCovRun.exe), the App Paths key an installer writes (Mono keeps HKLM under
    /// MONO_REGISTRY_PATH, here this run's own folder), and GDAL and the GeoModule set up as the view model's Initialize
    /// does it.
    /// </summary>
    public class Tap6Install : IDisposable
    {
        public Tap6Install()
        {
            Root = Path.Combine(Path.GetTempPath(), "tap6accel_" + Guid.NewGuid().ToString("N"));
            // This must be set before Registry.SetValue below, so that the HKLM key lands inside
            // this run's folder.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Root, "registry"));
            Folder = Path.Combine(Root, "TAP6");
            // The gdal subfolder is named after the bitness of the running process.
            foreach (var d in new[] { "WORK", "FileScript", "DEM", Path.Combine("gdal", Environment.Is64BitProcess ? "x64" : "x86") })
                Directory.CreateDirectory(Path.Combine(Folder, d));
            // Parent.Parent of proj/share is the gdal-data folder, where the CSV files go.
            var data = Directory.CreateDirectory(Path.Combine(Folder, "gdal", "gdal-data", "proj", "share")).Parent.Parent.FullName;
            // The CSV tables are kept to a minimum: gcs.csv lists only NAD83 and WGS 84, and
            // pcs.csv has only a header.
            File.WriteAllText(Path.Combine(data, "gcs.csv"), "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,DATUM_CODE\n4269,\"NAD83\",6269\n4326,\"WGS 84\",6326\n");
            File.WriteAllText(Path.Combine(data, "pcs.csv"), "COORD_REF_SYS_CODE,COORD_REF_SYS_NAME,UOM_CODE\n");
            // Takes the first of PROJ_DATA, PROJ_LIB or /usr/share/proj that holds a proj.db;
            // First throws when none of them does.
            var proj = new[] { Environment.GetEnvironmentVariable("PROJ_DATA"), Environment.GetEnvironmentVariable("PROJ_LIB"), "/usr/share/proj" }
                .First(d => !string.IsNullOrEmpty(d) && File.Exists(Path.Combine(d, "proj.db")));
            File.Copy(Path.Combine(proj, "proj.db"), Path.Combine(data, "proj", "share", "proj.db"));
            // Both land-use sources are switched off in the defaults.
            File.WriteAllText(Path.Combine(Folder, "SWDefaults.ini"), "[Land Use]\nUseNlcd=0\nUseModis=0\n");
            // SWHDCovRun.exe has to be present in the test output folder for this copy to work.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SWHDCovRun.exe"), Path.Combine(Folder, "SWHDCovRun.exe"));

            // A 0.3 x 0.3 degree grid around (34.5, -85.5), rising 1 m a cell to the east, indexed in swsrcidx.dbf.
            const int n = 30;
            // A 30 by 30 grid of little-endian floats, row by row: each row runs from 200 m in the
            // west column to 229 m in the east one.
            var dem = Path.Combine(Folder, "DEM", "hills.flt");
            using (var w = new BinaryWriter(File.Create(dem)))
                for (var r = 0; r < n; r++)
                    for (var c = 0; c < n; c++) w.Write(200f + c);
            // From the header, the grid spans -85.65 to -85.65 + 30 × 0.01 = -85.35 in longitude
            // and 34.35 to 34.65 in latitude. LSBFIRST matches BinaryWriter's byte order.
            File.WriteAllText(Path.ChangeExtension(dem, "hdr"), "ncols 30\nnrows 30\nxllcorner -85.65\nyllcorner 34.35\ncellsize 0.01\nNODATA_value -9999\nbyteorder LSBFIRST\n");
            File.WriteAllText(Path.ChangeExtension(dem, "prj"), "GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137.0,298.257223563]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]]");
            // The single index record gives the same extents as the header, so lookups around
            // (34.5, -85.5) resolve to hills.flt.
            using (var w = new DBFWriter(ElevationIndex))
            {
                w.Fields = new[] { new DBFField("SOURCEFILE", NativeDbType.Char, 40), new DBFField("SOURCEPATH", NativeDbType.Char, 200),
                    new DBFField("WLON", NativeDbType.Numeric, 12, 4), new DBFField("ELON", NativeDbType.Numeric, 12, 4),
                    new DBFField("SLAT", NativeDbType.Numeric, 12, 4), new DBFField("NLAT", NativeDbType.Numeric, 12, 4) };
                w.WriteRecord("hills.flt", Path.GetDirectoryName(dem), -85.65, -85.35, 34.35, 34.65);
            }

            // Tap6Environment finds the install folder, and WORK under it, through this key.
            Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\swtap32.exe", "Path", Folder);
            // The error callback rethrows, so a GDAL setup failure fails the fixture instead of
            // being swallowed.
            GdalTap6.SetRuntimeEnvironment(false, e => throw e);
            Geo = new GeoModule();
            Geo.Initialize(null);
        }

        public string Root { get; }
        public string Folder { get; }
        public string Work => Path.Combine(Folder, "WORK");
        public string ElevationIndex => Path.Combine(Folder, "FileScript", "swsrcidx.dbf");
        public string CovRunArgs => Path.Combine(Folder, "SWHDCovRun.args.txt");
        public GeoModule Geo { get; }

        /// <summary>The command line as the view model parses it.</summary>
        internal Tap6AccelCmdLine CmdLine(params string[] args)
        {
            // The caller's arguments come first; the install folder, user and license are always
            // appended after them.
            var all = args.Concat(new[] { "-Tap6InstallFolder", Folder, "-Tap6User", "ann", "-Tap6License", "L-1" }).ToArray();
            return (Tap6AccelCmdLine)new CommandLineParser(typeof(Tap6AccelCmdLine)).Parse(all);
        }

        /// <summary>Writes T, E and A files into WORK: a radial task of two 2 km radials (0 and 90 degrees); a section given replaces the default one.</summary>
        public void WriteTask(int id, string taskType, params string[] sections)
        {
            // These are the default sections; WriteTask swaps in any caller section that has the
            // same header.
            var parts = new List<string>
            {
                "[TASK]\ntask id=" + id + "\ntask type=" + taskType + "\ntask desc=Study " + id,
                "[facility data]\nfac_elv=0\nfac_elvun=m\ndeclat=34.5\ndeclon=-85.5\nFAC_DATUM=WGS84\ntx_a1agl=30\ntx_a1aglun=m\ntx_a1orien=0\n"
                + "tx_a1etilt=0\ntx_a1mtilt=0\ntx_a1mdir=0\ntx_a1invrt=0\ntx_a1erp=100\ntx_a1erpun=W\ntx_freqmhz=450\ntx_a1gain=0\ntx_a1gnun=dBd\nFAC_DESC=Hill\nfac_elmode=calc",
                "[eff curvature]\nk-value=1.333",
                "[Propagation Model]\nmodel=Egli",
                "[Mobile Data]\nTX_A1AGL=2\nTX_A1AGLUN=m\nMOB_RXREF=AGL\nRX_A1FLD=39\nRX_A1FLDUN=dBu",
                "[Land Use]\nInclude LUC=0\nLUC Template=URBAN",
                "[Obstruction Files]\nUse Files=0",
                "[Elevation Data]\nELX_INT=FCC",
                "[Field Dis]\nStep=0.5\nStep Units=km\nEnd Only=0",
            };
            foreach (var s in sections)
            {
                // Sections are matched on their text up to and including the first ']', ignoring
                // case. A header not found, such as [Quick Coverage], is appended. Each section
                // must begin with its bracketed header.
                var i = parts.FindIndex(p => p.StartsWith(s.Substring(0, s.IndexOf(']') + 1), StringComparison.OrdinalIgnoreCase));
                if (i < 0) parts.Add(s); else parts[i] = s;
            }
            // The E and A files reuse the task file name with its first character replaced.
            var name = Tap6Task.TaskIniFilenameFromTaskId(id);
            File.WriteAllText(Path.Combine(Work, name), string.Join("\n", parts) + "\n");
            // Each path line gives an azimuth of 0 or 90 degrees, a start of 0.10 km, an end of
            // 2.00 km and the end point's coordinates.
            File.WriteAllText(Path.Combine(Work, "E" + name.Substring(1)), "[Elevation Data]\nnumpaths=2\n"
                + "Path1=1|1|1|0.00|0.10|km|2.00|km|34.51801|-85.50000\nPath2=1|1|2|90.00|0.10|km|2.00|km|34.49999|-85.47819\n");
            File.WriteAllText(Path.Combine(Work, "A" + name.Substring(1)), "[antenna data]\ntx_a1gain=0\ntx_a1gnun=dBd\n");
        }

        public void Dispose()
        {
            // Only IOException is ignored, so a folder still in use is left behind; any other
            // exception propagates.
            try { Directory.Delete(Root, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// Classes in this collection share one Tap6Install, and xUnit does not run them in parallel.
    /// This matters because the environment variables and registry key are process-wide.
    /// </summary>
    [CollectionDefinition("Tap6")]
    public class Tap6Collection : ICollectionFixture<Tap6Install> { }

    /// <summary>Takes the status messages that the view model would show.</summary>
    internal class Reporter : IAccelModelStatusReporter
    {
        public readonly List<string> Messages = new List<string>();
        /// <summary>
        /// A lock guards the list in case messages arrive from more than one thread. Error messages
        /// get an "Error: " prefix.
        /// </summary>
        public void SetMessage(string msg, bool bIsError) { lock (Messages) Messages.Add((bIsError ? "Error: " : "") + msg); }
        /// <summary>
        /// Walks the InnerException chain outermost first, recording one error line per exception.
        /// </summary>
        public void ReportException(Exception ex) { for (; ex != null; ex = ex.InnerException) SetMessage(ex.Message, true); }
        public void Section(string msg) { SetMessage(msg, false); }
        /// <summary>
        /// Joins the messages under the same lock, one per line.
        /// </summary>
        public string All { get { lock (Messages) return string.Join("\n", Messages); } }
    }
}
