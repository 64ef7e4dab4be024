/*
 * Maps land-use classes to color preferences in two ways, by class name and by byte value, each as
 * a dictionary plus a lookup method.
 */
using System.Collections.Generic;
using System.Windows.Media;

namespace MitaTia.Tap7.Domain
{
   public interface ILandUsePreferences : ISettings
   {
      IDictionary<string, PreferenceSetting<Color>> NameToColorPreference { get; }
      PreferenceSetting<Color> GetColorPreferenceFor( string name );

      IDictionary<byte, PreferenceSetting<Color>> ValueToColorPreference { get; }
      PreferenceSetting<Color> GetColorPreferenceFor( byte value );
   }
}
