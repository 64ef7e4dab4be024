/*
 * Land-use color preferences for the NLCD 2011 classification, with one color setting for each
 * named land-cover class, from open water and ice through the developed, forest, scrub, grassland,
 * crop and wetland classes. Besides these named properties, it carries the name-keyed and
 * byte-keyed lookups inherited from ILandUsePreferences.
 */
using System;
using System.Windows.Media;

namespace MitaTia.Tap7.Domain
{
   public interface INlcd2011LandUsePreferences : ILandUsePreferences, ISettings, IEquatable<INlcd2011LandUsePreferences>
   {
      /// <summary>
      /// Opacity is the only non-color setting here, and it is not tied to any single class.
      /// </summary>
      PreferenceSetting<double> Opacity { get; }
      PreferenceSetting<Color> NotAvailable { get; }
      PreferenceSetting<Color> OpenWater { get; }
      PreferenceSetting<Color> PerennialIceSnow { get; }
      PreferenceSetting<Color> DevelopedOpenSpace { get; }
      PreferenceSetting<Color> DevelopedLowIntensity { get; }
      PreferenceSetting<Color> DevelopedMediumIntensity { get; }
      PreferenceSetting<Color> DevelopedHighIntensity { get; }
      PreferenceSetting<Color> BarrenLandRockSandClay { get; }
      PreferenceSetting<Color> ForestDeciduous { get; }
      PreferenceSetting<Color> ForestEvergreen { get; }
      PreferenceSetting<Color> ForestMixed { get; }
      PreferenceSetting<Color> ScrubDwarf { get; }
      PreferenceSetting<Color> ScrubShrub { get; }
      PreferenceSetting<Color> HerbaceousGrassland { get; }
      PreferenceSetting<Color> HerbaceousSedge { get; }
      PreferenceSetting<Color> Lichens { get; }
      PreferenceSetting<Color> Moss { get; }
      PreferenceSetting<Color> PastureHay { get; }
      PreferenceSetting<Color> CultivatedCrops { get; }
      PreferenceSetting<Color> WoodyWetlands { get; }
      PreferenceSetting<Color> EmergentHerbaceousWetlands { get; }
   }
}
