/*
 * Holds application-wide settings (data folders, a notification timeout, user settings and a keyed
 * dictionary of preference objects) and is serialized as a data contract. Path setters check that
 * a URI is absolute and, for the two data folders, that the folder exists. The constructor points
 * both data folders at the process's current directory. Database settings are not serialized; they
 * are rebuilt around this instance in the constructor and again after deserialization, so their
 * connection strings follow ApplicationDataPath. MergeSettings folds another instance's timeout,
 * user settings and preferences into this one.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Domain {
    [DataContract]
    public class DevApplicationSettings : IApplicationSettings {
        /// <summary>
        /// Value returned by Key, identifying this object among ISettings instances.
        /// </summary>
        public const string ApplicationSettingsKey = "ApplicationSettings";

        private Uri _applicationDataPath;
        private Uri _userDataPath;
        private Uri _gdalRootPath;

        private Uri _studyServerApplicationPath;

        public DevApplicationSettings() {
            // Both data folders start at the working directory, assigned through the property
            // setters so their absolute-URI and existence checks run on it.
            var defaultPath = Directory.GetCurrentDirectory();
            var defaultUri = new Uri(defaultPath, UriKind.Absolute);
            ApplicationDataPath = defaultUri;
            UserDataPath = defaultUri;
            // Passes this instance, which the database settings keep and read ApplicationDataPath
            // from on every connection-string request.
            DatabaseSettings = new DevDatabaseSettings(this);
            this.UserSettings = new UserSettings();
            // Default of 3 seconds, the same value ResetToDefault restores.
            UserNotificationDisplayTimeout_sec = 3;
            Preferences = new Dictionary<string,ISettings>();
        }

        /// <summary>
        /// DataContractSerializer does not run constructors, and DatabaseSettings is not a data
        /// member, so without this callback it would be null after loading.
        /// </summary>
        [OnDeserialized()]
        private void OnDeserialized(StreamingContext context) {
            DatabaseSettings = new DevDatabaseSettings(this);
        }

        /// <summary>
        /// Null throws via ThrowIfNull; a relative URI or a folder missing on disk throws
        /// ArgumentException, and because deserialization assigns through this setter, a loaded
        /// file naming a missing folder fails to load.
        /// </summary>
        [DataMember]
        public Uri ApplicationDataPath {
            get {
                return _applicationDataPath;
            }
            
            set {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(value.IsAbsoluteUri, "ApplicationDataPath must be absolute URI");
                Validate.Require<ArgumentException>(Directory.Exists(value.LocalPath), "ApplicationDataPath does not exist");
                _applicationDataPath = value;
            }
        }

        [DataMember]
        public Uri UserDataPath {
            get {
                return _userDataPath;
            }
            
            set {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(value.IsAbsoluteUri, "UserDataPath must be absolute URI");
                Validate.Require<ArgumentException>(Directory.Exists(value.LocalPath), "UserDataPath does not exist");
                _userDataPath = value;
            }
        }

        /// <summary>
        /// Not a data member, so it is never saved and is null after construction or loading; only
        /// absoluteness is checked, not existence.
        /// </summary>
        public Uri StudyServerApplicationPath {
            get {
                return _studyServerApplicationPath;
            }
           
            set {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(value.IsAbsoluteUri, "StudyServerApplicationPath must be absolute URI");
                _studyServerApplicationPath = value;
            }
        }

        [DataMember]
        public double UserNotificationDisplayTimeout_sec { get; set; }

        /// <summary>
        /// Always Settings.xml inside UserDataPath; the setter discards any value, so a
        /// deserialized filename cannot override it.
        /// </summary>
        [DataMember]
        public string UserSettingsFilename {
            get {
                var path = Path.Combine(this.UserDataPath.LocalPath, "Settings.xml");
                return path;
            }
            set {
            }
        }

        /// <summary>
        /// Unlike the other paths, accepts null or relative URIs without checks.
        /// </summary>
        [DataMember]
        public Uri GdalRootPath {
            get {
                return _gdalRootPath;
            }
            
            set {
                _gdalRootPath = value;
            }
        }

        public IDatabaseSettings DatabaseSettings {
            get;
            private set;
        }

        [DataMember]
        public IUserSettings UserSettings {
            get;
            private set;
        }

        [DataMember]
        public IDictionary<string,ISettings> Preferences {
            get;
            private set;
        }

        /// <summary>
        /// With a Dictionary, an unknown key throws KeyNotFoundException; an entry of another type
        /// yields null.
        /// </summary>
        public TPreferenceSettings GetPreferences<TPreferenceSettings>(string key) where TPreferenceSettings : class, ISettings {
            return Preferences[key] as TPreferenceSettings;
        }

        /// <summary>
        /// Returns the first entry of the requested type in the dictionary's enumeration order, or
        /// null if none matches.
        /// </summary>
        public TPreferenceSettings GetPreferences<TPreferenceSettings>() where TPreferenceSettings : class, ISettings {
            return (from pref in Preferences.Values.OfType<TPreferenceSettings>()
                   select pref).FirstOrDefault();
        }

        /// <summary>
        /// Data folder paths, StudyServerApplicationPath and GdalRootPath are left as they are. For
        /// a key already present, the existing object merges the incoming one; for a new key, the
        /// incoming object itself is added, so both settings then hold the same instance.
        /// </summary>
        public void MergeSettings(IApplicationSettings newSettings) {
            newSettings.ThrowIfNull();

            this.UserNotificationDisplayTimeout_sec = newSettings.UserNotificationDisplayTimeout_sec;
            this.UserSettings.MergeSettings(newSettings.UserSettings);

            foreach (var key in newSettings.Preferences.Keys) {
                if (this.Preferences.ContainsKey(key)) {
                    Preferences[key].MergeSettings(newSettings.Preferences[key]);
                } else {
                    var value = newSettings.Preferences[key];
                    Preferences.Add(key, value);
                }
            }
        }

        public string Key {
            get { return ApplicationSettingsKey; }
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
        /// Generic ISettings entry point; any object that is not IApplicationSettings is rejected
        /// with ArgumentException naming its type.
        /// </summary>
        public void MergeSettings(ISettings newSettings) {
            var appSettings = newSettings as IApplicationSettings;
            if (appSettings == null) {
                throw new ArgumentException("Trying to merge IApplicationSettings with wrong type: " + newSettings.GetType().FullName);
            } else {
                this.MergeSettings(appSettings);
            }
        }

        /// <summary>
        /// Only the timeout is reset; paths, user settings and preferences keep their values.
        /// </summary>
        public void ResetToDefault() {
            this.UserNotificationDisplayTimeout_sec = 3;
        }
    }
}
