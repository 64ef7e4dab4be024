using MitaTia.Tap7.Common.Utility;
using System.Diagnostics.CodeAnalysis;
using Microsoft.Win32;
using System.IO;
using NLog;

namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// Exposes information about TAP6 environment, including installation paths and accessibility of DEM and classification files.
    /// </summary>
    public sealed class Tap6Environment
    {
        #region Constants

        /// <summary>
        /// The name of the app paths key for swtap32.exe.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Directory.Exists(System.String)"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.File.Exists(System.String)")]
        private const string Swtap32Key = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\swtap32.exe";

        /// <summary>
        /// The name of the app paths key for swtap6menu.exe.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.File.Exists(System.String)"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Directory.Exists(System.String)")]
        private const string Swtap6MenuKey = @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\swtap6menu.exe";

        #endregion

        #region Public methods

        /// <summary>
        /// Returns the installation folder of TAP6.
        /// </summary>
        /// <returns>The installation folder, or an empty string if it cannot be found.</returns>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes"), SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Directory.Exists(System.String)")]
        public static string GetInstallFolder()
        {
            // Empty string means no usable folder; every other helper in this class treats empty
            // or whitespace as "TAP6 not installed".
            var rtn = string.Empty;

            // look for the value swtap32.exe\Path
            var obj = Registry.GetValue(Tap6Environment.Swtap32Key, "Path", string.Empty);
            // Registry.GetValue returns null when the key itself is missing, and the given default
            // (empty) when only the value is missing.
            var path = obj as string;
            // A missing swtap32 key ends the search; the swtap6menu key is only tried when the
            // swtap32 key exists but its path is empty or absent on disk.
            if (path == null)
                LogManager.GetCurrentClassLogger().Warn("TAP6 key swtap32.exe\\Path is missing");
            else if (path.Length == 0 || !Directory.Exists(path)) // value was not found or it doesn't exist
            {
                // try swtap6menu.exe
                obj = Registry.GetValue(Tap6Environment.Swtap6MenuKey, "Path", string.Empty);
                var menuPath = obj as string;
                if (menuPath == null)
                    LogManager.GetCurrentClassLogger().Warn("TAP6 key swtap6menu.exe\\Path is missing");
                else // value was found
                {
                    // use the menu path (!!! ASSUME THE MENU PATH DIRECTORY IS THE KEY TO OPERATION OF TAP6)
                    rtn = menuPath;
                    // The menu path is returned even when the folder does not exist; only a
                    // warning is logged.
                    if (!Directory.Exists(menuPath))
                        LogManager.GetCurrentClassLogger().Warn("TAP6 folder does not exist: {0}", rtn);
                }
                
            }
            else // value was found and it exists
                rtn = path;
            
            return rtn;
        }

        /// <summary>
        /// Returns the full path and name of the elevation map index dBase file.
        /// </summary>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.File.Exists(System.String)")]
        public static string GetElevationMapIndexFilename()
        {
            const string elevationMapIndexFilename = "swsrcidx.dbf";

            string tap6FilePath = Tap6Environment.GetInstallFolder();
            string rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(tap6FilePath))
            {
                rtn = Path.Combine(tap6FilePath, "FileScript", elevationMapIndexFilename);
                // An index path that does not exist is reported as empty, so callers need only one
                // emptiness check.
                if (!File.Exists(rtn))
                {
                    LogManager.GetCurrentClassLogger().Warn("TAP6 elevation index database does not exist: {0}", rtn);
                    rtn = string.Empty;
                }
            }
            return rtn;
        }

        /// <summary>
        /// Returns the full path of the TAP6 work folder.
        /// </summary>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Path.Combine(System.String,System.String)")]
        public static string GetWorkFolder()
        {
            const string workFolderName = "WORK";

            string tap6FilePath = Tap6Environment.GetInstallFolder();
            string rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(tap6FilePath))
            {
                // Unlike the file lookups, the folder's existence is not checked.
                rtn = Path.Combine(tap6FilePath, workFolderName);
            }
            return rtn;
        }

        /// <summary>
        /// Returns the full path and name of the lulc loss template dBase file.
        /// </summary>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.File.Exists(System.String)")]
        public static string GetLulcLossTemplateFilename()
        {
            const string templateFilename = "swlulcdb.dbf";

            string tap6FilePath = Tap6Environment.GetInstallFolder();
            string rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(tap6FilePath))
            {
                rtn = Path.Combine(tap6FilePath, "LULC", templateFilename);
                if (!File.Exists(rtn))
                {
                    LogManager.GetCurrentClassLogger().Warn("TAP6 LULC loss template database does not exist: {0}", rtn);
                    rtn = string.Empty;
                }
            }
            return rtn;
        }

        /// <summary>
        /// Returns the path of the folder containing .ant antenna data files.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Path.Combine(System.String,System.String)")]
        public static string GetAntennaFolder()
        {
            const string antennaFolderName = "ANTENNAS";

            string tap6FilePath = Tap6Environment.GetInstallFolder();
            string rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(tap6FilePath))
            {
                rtn = Path.Combine(tap6FilePath, antennaFolderName);
            }
            return rtn;
        }

        /// <summary>
        /// Returns the path and filename of the SWAliasANT.ini antenna alias filename.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.File.Exists(System.String)")]
        public static string GetAntennaAliasFilename()
        {
            const string swAliasFilename = @"SWAliasANT.ini";
            string antennaFolder = GetAntennaFolder();
            string rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(antennaFolder))
            {
                // Built on the antenna folder, so it is empty whenever no install folder is found.
                rtn = Path.Combine(antennaFolder, swAliasFilename);
                if (!File.Exists(rtn))
                {
                    LogManager.GetCurrentClassLogger().Warn("TAP6 antenna alias filename does not exist: {0}", rtn);
                    rtn = string.Empty;
                }
            }
            return rtn;
        }

        /// <summary>
        /// Gets the full path of the folder for TAP6 land use and land cover feature files
        /// </summary>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "System.IO.Path.Combine(System.String,System.String)")]
        public static string GetSurfaceFeaturesFolder()
        {
            const string surfaceFolderName = "SURFACE";
            var tap6Directory = Tap6Environment.GetInstallFolder();
            var rtn = string.Empty;
            if (!string.IsNullOrWhiteSpace(tap6Directory))
            {
                // Existence is not checked; callers get a path even when the folder is absent.
                rtn = Path.Combine(tap6Directory, surfaceFolderName);
            }
            return rtn;
        }
        #endregion
    }
}
