/*
 * Points the process at a bundled GDAL under the install folder. Outside development mode it picks
 * the x86 or x64 binary folder by process bitness, puts that folder into PATH, and sets GDAL_DATA,
 * GDAL_DRIVER_PATH and PROJ_LIB. The PATH rewrite swaps the first existing entry holding a
 * gdal*.dll file for the bundled folder, or prepends the folder when there is none, and drops
 * entries whose directory is missing. LogRuntimeEnvironment records the result afterwards.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.IO;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public sealed class GdalTap6
    {
        // Set environment variables required by GDAL
        public static void SetRuntimeEnvironment(bool isDevelopmentMode, Action<Exception> exceptionReporter)
        {
            LogManager.GetCurrentClassLogger().Info("Process bitness {0}-bit", Environment.Is64BitProcess ? "64" : "32");
            // In development mode only the bitness is logged, and every variable is left
            // unchanged.
            if (isDevelopmentMode) return;

            string installFolder = Tap6Environment.GetInstallFolder();
            string gdalBinPath = Path.Combine(installFolder, "gdal");
            string gdalDataPath = Path.Combine(gdalBinPath, "gdal-data");
            string projDataPath = Path.Combine(gdalDataPath, "proj", "share");
            string bitness = "x86";
            if (Environment.Is64BitProcess)
            {
                bitness = "x64";
            }
            // For a 64-bit process the layout is <install>\gdal\x64 for binaries,
            // <install>\gdal\x64\plugins for drivers, <install>\gdal\gdal-data for data and
            // <install>\gdal\gdal-data\proj\share for PROJ.
            gdalBinPath = Path.Combine(gdalBinPath, bitness);
            SetPathEnvironmentVariable(gdalBinPath, exceptionReporter);
            string gdalDriverPath = Path.Combine(gdalBinPath, "plugins");
            WindowsEnvironment.SetEnvironmentVariable("GDAL_DATA", gdalDataPath);
            WindowsEnvironment.SetEnvironmentVariable("GDAL_DRIVER_PATH", gdalDriverPath);
            WindowsEnvironment.SetEnvironmentVariable("PROJ_LIB", projDataPath);
        }

        private static void SetPathEnvironmentVariable(string gdalBinPath, Action<Exception> exceptionReporter)
        {
            string oldPath = Environment.GetEnvironmentVariable("PATH");
            // An empty or whitespace PATH is treated as an error rather than replaced.
            if (String.IsNullOrWhiteSpace(oldPath)) throw new Tap7Exception("Error retrieving PATH environment variable");

            string[] paths = oldPath.Split (new[]{Path.PathSeparator});
            var pathList = paths.ToList();
            // A directory that does not exist never matches. A failure while listing one is passed
            // to the reporter, if any, and counts as no match.
            Predicate<string> matchGdalDll = strPath =>
            {
                var foundGdalDll = false;
                if (Directory.Exists(strPath))
                {
                    try
                    {
                        var gdalDlls = Directory.GetFiles(strPath, "gdal*.dll");
                        foundGdalDll = gdalDlls.Length > 0;
                    }
                    catch (Exception ex)
                    {
                        if (exceptionReporter != null) exceptionReporter(ex);
                    }
                }
                return foundGdalDll;
            };
            // FindIndex stops at the first match, so only the earliest GDAL folder is replaced and
            // any later ones stay behind it.
            int iPos = pathList.FindIndex(matchGdalDll);
            if (iPos == -1)
            {
                LogManager.GetCurrentClassLogger().Info("no GDAL in path before T6Accel");	// This is a normal condition
                pathList.Insert(0, gdalBinPath);
            }
            else
            {
                // found one, replace it!
                LogManager.GetCurrentClassLogger().Info("found a GDAL DLL at |{0}|", pathList[iPos]);
                pathList[iPos] = gdalBinPath;
            }
            LogManager.GetCurrentClassLogger().Info("GDAL DLL path is |{0}|", gdalBinPath);

            var sb = new StringBuilder(oldPath.Length);
            foreach (var strPath in pathList)
            {
                // Missing directories, the bundled folder included, are dropped with a warning.
                // For example, "C:\a;C:\gone;C:\b" becomes "C:\a;C:\b" on Windows.
                if (Directory.Exists(strPath))
                {
                    sb.Append(strPath);
                    sb.Append(Path.PathSeparator);
                }
                else
                {
                    LogManager.GetCurrentClassLogger().Warn("path contains a directory that does not exist: {0}", strPath);
                }
            }
            // take off the last ;
            sb.Remove(sb.Length - 1, 1);
            WindowsEnvironment.SetEnvironmentVariable("PATH", sb.ToString());
        }

        public static void LogRuntimeEnvironment()
        {
            WindowsEnvironment.LogEnvironmentVariable("PATH");
            WindowsEnvironment.LogEnvironmentVariable("GDAL_DATA");
            WindowsEnvironment.LogEnvironmentVariable("GDAL_DRIVER_PATH");
        }
    }
}
