/*
 * Groups application-wide settings: application data, user data, study server and GDAL root
 * locations as Uris, a user settings filename, a notification display timeout, and the nested
 * database and user settings. Preference groups sit in a string-keyed dictionary and can be
 * fetched either by key or by type. MergeSettings takes a whole other settings object.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain
{
   public interface IApplicationSettings : ISettings
   {
      Uri ApplicationDataPath { get; }
      Uri UserDataPath { get; }
      Uri StudyServerApplicationPath { get; }
      string UserSettingsFilename { get; }
      Uri GdalRootPath { get; }
      double UserNotificationDisplayTimeout_sec { get; set; }

      IDatabaseSettings DatabaseSettings { get; }
      IUserSettings UserSettings { get; }
      IDictionary<string, ISettings> Preferences { get; }
      TPreferenceSettings GetPreferences<TPreferenceSettings>( string key ) where TPreferenceSettings : class, ISettings;
      TPreferenceSettings GetPreferences<TPreferenceSettings>() where TPreferenceSettings : class, ISettings;

      void MergeSettings( IApplicationSettings newSettings );
   }
}
