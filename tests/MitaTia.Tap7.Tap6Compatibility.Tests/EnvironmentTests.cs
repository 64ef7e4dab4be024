/*
 * Checks how the install folder and the paths under it are derived from the App Paths registry
 * entries, and which GDAL and PROJ variables the fixture's GdalTap6.SetRuntimeEnvironment call
 * left in the process. The tests read and change shared state: the fixture's registry keys, files
 * in its folders, and the process-wide environment and NLog configuration. They therefore depend
 * on the "Tap6" collection, which keeps them from running alongside the other classes that use the
 * same install.
 */
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using NLog;
using NLog.Targets;
using Xunit;

namespace MitaTia.Tap7.Tap6Compatibility.Tests
{
    /// <summary>Job 8: the install folders found through the App Paths keys, and the GDAL environment under it.</summary>
    [Collection("Tap6")]
    public class EnvironmentTests
    {
        private readonly Tap6Install _fx;
        public EnvironmentTests(Tap6Install fx) { _fx = fx; }

        [Fact]
        public void Folders_ComeFromTheSwtap32Key()
        {
            Assert.Equal(_fx.Folder, Tap6Environment.GetInstallFolder());
            Assert.Equal(Path.Combine(_fx.Folder, "WORK"), Tap6Environment.GetWorkFolder());
            Assert.Equal(Path.Combine(_fx.Folder, "FileScript", "swsrcidx.dbf"), Tap6Environment.GetElevationMapIndexFilename());
            Assert.Equal(Path.Combine(_fx.Folder, "LULC", "swlulcdb.dbf"), Tap6Environment.GetLulcLossTemplateFilename());
            Assert.Equal(Path.Combine(_fx.Folder, "ANTENNAS"), Tap6Environment.GetAntennaFolder());
            Assert.Equal(Path.Combine(_fx.Folder, "SURFACE"), Tap6Environment.GetSurfaceFeaturesFolder());
            // No alias file exists yet, so an empty string is expected; the file written next
            // stays in the shared install for the tests that run after this one.
            Assert.Equal(string.Empty, Tap6Environment.GetAntennaAliasFilename());
            File.WriteAllText(Path.Combine(_fx.Folder, "ANTENNAS", "SWAliasANT.ini"), "");
            Assert.Equal(Path.Combine(_fx.Folder, "ANTENNAS", "SWAliasANT.ini"), Tap6Environment.GetAntennaAliasFilename());
        }

        [Fact]
        public void InstallFolder_FallsBackToTheMenuKeyAndIsEmptyWithoutEither()
        {
            var menu = Path.Combine(_fx.Root, "menu");
            try
            {
                // The swtap32.exe key now names a folder that was never created, which is what
                // makes the lookup fall through to the swtap6menu.exe key.
                Registry.SetValue(Tap6Install.AppPaths + "swtap32.exe", "Path", Path.Combine(_fx.Root, "gone"));
                Registry.SetValue(Tap6Install.AppPaths + "swtap6menu.exe", "Path", menu);
                Assert.Equal(menu, Tap6Environment.GetInstallFolder());
                // The menu folder holds no FileScript index, so the index filename is empty even
                // though the folder itself is returned.
                Assert.Equal(string.Empty, Tap6Environment.GetElevationMapIndexFilename());

                using (var appPaths = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths", true))
                {
                    // Both subkeys were set just above; DeleteSubKeyTree throws when the named
                    // subkey is missing.
                    appPaths.DeleteSubKeyTree("swtap32.exe");
                    appPaths.DeleteSubKeyTree("swtap6menu.exe");
                }
                Assert.Equal(string.Empty, Tap6Environment.GetInstallFolder());
                Assert.Equal(string.Empty, Tap6Environment.GetWorkFolder());
                Assert.Equal(string.Empty, Tap6Environment.GetSurfaceFeaturesFolder());
                Assert.Null(Tap6ElevationIndex.GetElevationFileList(new MitaTia.Tap7.Geo.GeoBoundingBox(new MitaTia.Tap7.Geo.Wgs84Point(-85, 34)), _fx.Geo.ElevationSourceFactory));
            }
            finally
            {
                // Restores the key that every other test reads; the swtap6menu.exe entry is not
                // recreated.
                Registry.SetValue(Tap6Install.AppPaths + "swtap32.exe", "Path", _fx.Folder);
            }
        }

        [Fact]
        public void GdalRuntimeEnvironment_PointsAtTheInstallsGdalAndIsLogged()
        {
            var gdal = Path.Combine(_fx.Folder, "gdal");
            // The binary folder follows the process bitness, as the fixture created it.
            var bin = Path.Combine(gdal, Environment.Is64BitProcess ? "x64" : "x86");
            Assert.Equal(Path.Combine(gdal, "gdal-data"), Environment.GetEnvironmentVariable("GDAL_DATA"));
            Assert.Equal(Path.Combine(bin, "plugins"), Environment.GetEnvironmentVariable("GDAL_DRIVER_PATH"));
            Assert.Equal(Path.Combine(gdal, "gdal-data", "proj", "share"), Environment.GetEnvironmentVariable("PROJ_LIB"));
            var path = Environment.GetEnvironmentVariable("PATH").Split(Path.PathSeparator);
            Assert.Equal(bin, path[0]);
            // PATH after setup is the binary folder followed by the pre-setup entries, in their
            // original order, with directories that do not exist dropped.
            Assert.Equal(_fx.PathBefore.Split(Path.PathSeparator).Where(Directory.Exists), path.Skip(1));

            var before = Environment.GetEnvironmentVariable("PATH");
            // A second call, this time with true, must leave PATH exactly as it was, so the binary
            // folder is not prepended again.
            GdalTap6.SetRuntimeEnvironment(true, e => throw e);
            Assert.Equal(before, Environment.GetEnvironmentVariable("PATH"));

            // Captures log output in memory at Info level, with the bare message as layout, so the
            // logged lines can be matched as plain text.
            var memory = new MemoryTarget { Layout = "${message}" };
            NLog.Config.SimpleConfigurator.ConfigureForTargetLogging(memory, LogLevel.Info);
            try
            {
                GdalTap6.LogRuntimeEnvironment();
                Assert.Contains("show environment variable |GDAL_DATA| = |" + Path.Combine(gdal, "gdal-data") + "|", memory.Logs);
                Assert.Contains("show environment variable |PATH| = |" + before + "|", memory.Logs);
            }
            finally
            {
                // Clearing the configuration detaches the memory target so later tests do not log
                // into it.
                LogManager.Configuration = null;
            }
        }
    }
}
