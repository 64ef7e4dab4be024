/*
 * Builds SQL Server LocalDB connection strings for seven database files kept in the application
 * data folder. Each property computes its string on every read from the owning settings'
 * ApplicationDataPath, so changing that folder changes all seven strings at once. The setters
 * ignore their input, so values read from a serialized file are dropped. The class holds no
 * settings of its own, so merging and resetting do nothing.
 */
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Serialization;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Domain {
    [DataContract]
    public class DevDatabaseSettings : IDatabaseSettings
    {
        public const string DatabaseSettingsKey = "DatabaseSettings";

        public DevDatabaseSettings(IApplicationSettings appSettings) {
            // The owning settings object is required; a null one throws here, before any
            // connection string can be built.
            appSettings.ThrowIfNull();
            this.AppSettings= appSettings;
        }

        public IApplicationSettings AppSettings {
            get;
            private set;
        }

        /// <summary>
        /// Example: with ApplicationDataPath pointing at folder D, this yields AttachDBFilename
        /// D\FixedFacilityDb.mdf and InitialCatalog FixedFacilities.
        /// </summary>
        [DataMember]
        public string FixedFacilityDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("FixedFacilityDb.mdf", "FixedFacilities");
                return sqlCsBuilder.ConnectionString;
            }
            // Deserialization may assign this member; the value is discarded and the getter keeps
            // computing its own.
            set {
                
            }
        }

        [DataMember]
        public string MobileFacilityDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("MobileFacilityDb.mdf", "MobileFacilities");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        [DataMember]
        public string AntennaDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("AntennaCatalogDb.mdf", "AntennaCatalog");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        [DataMember]
        public string TransmissionLineDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("TransmissionLineCatalogDb.mdf", "TransmissionLineCatalog");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        [DataMember]
        public string ElevationCatalogDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("ElevationCatalogDb.mdf", "ElevationCatalog");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        [DataMember]
        public string LandUseCatalogDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("LandUseCatalogDb.mdf", "LandUseCatalog");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        [DataMember]
        public string TemplateDbConnectionString {
            get {
                var sqlCsBuilder = CreateConnectionStringBuilder("TemplateCatalogDb.mdf", "TemplateCatalog");
                return sqlCsBuilder.ConnectionString;
            }
            set {

            }
        }

        /// <summary>
        /// Joins the data folder's local path with the file name and attaches that file to the
        /// default LocalDB instance under the given catalog name. It uses Windows integrated
        /// authentication, so the string carries no user name or password.
        /// </summary>
        private SqlConnectionStringBuilder CreateConnectionStringBuilder(string mdfFileName, string initialCatalog) {
            var mdfPath = Path.Combine(this.AppSettings.ApplicationDataPath.LocalPath, mdfFileName);
            var cs = new SqlConnectionStringBuilder {
                AttachDBFilename = mdfPath,
                DataSource = @"(LocalDB)\MSSQLLocalDB",
                InitialCatalog = initialCatalog,
                IntegratedSecurity = true,
            };
            return cs;
        }

        /// <summary>
        /// Fixed key identifying these settings among ISettings instances.
        /// </summary>
        public string Key {
            get { return DatabaseSettingsKey; }
        }

        public string DisplayName {
            get;
            set;
        }

        public string DisplayDescription {
            get;
            set;
        }

        /// <summary>
        /// Accepts any input, including null or another settings type, without error.
        /// </summary>
        public void MergeSettings(ISettings newSettings) {
            // No settings here
        }

        public void ResetToDefault() {
            // No settings here
        }
    }
}
