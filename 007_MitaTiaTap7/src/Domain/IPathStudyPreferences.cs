/*
 * Holds path-study chart preferences: a color and a stroke thickness for each drawn element
 * (earth, Fresnel, RF path, receive and transmit antennas, topography), plus the chart background
 * color.
 */
using System;
using System.Windows.Media;

namespace MitaTia.Tap7.Domain
{
   public interface IPathStudyPreferences : ISettings, IEquatable<IPathStudyPreferences>
   {
      PreferenceSetting<Color> ChartBackgroundColor { get; }
      PreferenceSetting<Color> EarthColor { get; }
      PreferenceSetting<double> EarthStrokeThickness { get; }
      PreferenceSetting<Color> FresnelColor { get; }
      PreferenceSetting<double> FresnelStrokeThickness { get; }
      PreferenceSetting<Color> RfPathColor { get; }
      PreferenceSetting<double> RfPathStrokeThickness { get; }
      PreferenceSetting<Color> RxAntennaColor { get; }
      PreferenceSetting<double> RxAntennaStrokeThickness { get; }
      PreferenceSetting<Color> TopoColor { get; }
      PreferenceSetting<double> TopoStrokeThickness { get; }
      PreferenceSetting<Color> TxAntennaColor { get; }
      PreferenceSetting<double> TxAntennaStrokeThickness { get; }

      /// <summary>
      /// The Ge-prefixed pairs set color and stroke thickness for a second group of items: Los,
      /// Fresnel, ground path, Rx tower and Tx tower.
      /// </summary>
      PreferenceSetting<Color> GeLosColor { get; }
      PreferenceSetting<double> GeLosStrokeThickness { get; }
      PreferenceSetting<Color> GeFresnelColor { get; }
      PreferenceSetting<double> GeFresnelStrokeThickness { get; }
      PreferenceSetting<Color> GeGroundPathColor { get; }
      PreferenceSetting<double> GeGroundPathStrokeThickness { get; }
      PreferenceSetting<Color> GeRxTowerColor { get; }
      PreferenceSetting<double> GeRxTowerStrokeThickness { get; }
      PreferenceSetting<Color> GeTxTowerColor { get; }
      PreferenceSetting<double> GeTxTowerStrokeThickness { get; }

      /// <summary>
      /// Nullable ids of the last path transmit and receive fixed facilities; unlike the color
      /// settings, these can be set.
      /// </summary>
      Guid? LastPathTransmitFixedFacility { get; set; }
      Guid? LastPathReceiveFixedFacility { get; set; }

      /// <summary>
      /// Autodraw and its point limit are also settable preference settings, an int and a bool.
      /// </summary>
      PreferenceSetting<int> MaximumAutodrawPathPoints { get; set; }
      PreferenceSetting<bool> Autodraw { get; set; }
   }
}
