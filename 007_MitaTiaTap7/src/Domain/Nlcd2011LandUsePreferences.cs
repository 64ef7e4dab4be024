/*
 * Holds the user's colour and opacity preferences for a set of land-use classes, serialised as a
 * data contract. Each class is a PreferenceSetting<Color> property, filled by reflection in
 * Initialize from a list of property name, display text and default colour. Two lazily built
 * read-only maps let callers find a class's setting by property name or by raster byte value, with
 * NotAvailable as the fallback. Copying, merging and resetting go through extension methods that
 * act on all preference settings. Equality compares opacity with a tolerance and each colour
 * exactly.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.Serialization;
using System.Windows.Media;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Utility.Extensions;
using GenericTypeExtensions = MitaTia.Tap7.Common.Utility.Extensions.GenericTypeExtensions;
using RealNumberExtensions = MitaTia.Tap7.Common.Utility.Extensions.RealNumberExtensions;

namespace MitaTia.Tap7.Domain
{
    /// <summary>
    /// Adding or renaming a land-use class means keeping four lists in step: the Initialize tuples,
    /// both map builders and the Equals chain.
    /// </summary>
    [DataContract]
    public class Nlcd2011LandUsePreferences :
        INlcd2011LandUsePreferences,
        IEquatable<INlcd2011LandUsePreferences>
    {
        /// <summary>
        /// Returned by Key, so it names this settings group wherever settings are looked up by key.
        /// </summary>
        public const string Nlcd2011LandUsePreferencesKey = "Nlcd2011LandUsePreferences";

        /// <summary>
        /// Holds the text "Opacity", which matches the Opacity property's name.
        /// </summary>
        public const string OpacityInpc = "Opacity";

        /// <summary>
        /// Created by Initialize with a default of 0.75, a range of 0.0 to 1.0, and one setting
        /// shared by every land-use class.
        /// </summary>
        [DataMember]
        public PreferenceSetting<double> Opacity { get; set; }

        #region Portable Land Use Class Colors

        /// <summary>
        /// Also used as the fallback in both GetColorPreferenceFor overloads, so any unknown name
        /// or byte is drawn in this colour.
        /// </summary>
        [DataMember]
        public PreferenceSetting<Color> NotAvailable { get; set; }

        [DataMember]
        public PreferenceSetting<Color> OpenWater { get; set; }

        [DataMember]
        public PreferenceSetting<Color> PerennialIceSnow { get; set; }

        [DataMember]
        public PreferenceSetting<Color> DevelopedOpenSpace { get; set; }

        [DataMember]
        public PreferenceSetting<Color> DevelopedLowIntensity { get; set; }

        [DataMember]
        public PreferenceSetting<Color> DevelopedMediumIntensity { get; set; }

        [DataMember]
        public PreferenceSetting<Color> DevelopedHighIntensity { get; set; }

        [DataMember]
        public PreferenceSetting<Color> BarrenLandRockSandClay { get; set; }

        [DataMember]
        public PreferenceSetting<Color> ForestDeciduous { get; set; }

        [DataMember]
        public PreferenceSetting<Color> ForestEvergreen { get; set; }

        [DataMember]
        public PreferenceSetting<Color> ForestMixed { get; set; }

        [DataMember]
        public PreferenceSetting<Color> ScrubDwarf { get; set; }

        [DataMember]
        public PreferenceSetting<Color> ScrubShrub { get; set; }

        [DataMember]
        public PreferenceSetting<Color> HerbaceousGrassland { get; set; }

        [DataMember]
        public PreferenceSetting<Color> HerbaceousSedge { get; set; }

        [DataMember]
        public PreferenceSetting<Color> Lichens { get; set; }

        [DataMember]
        public PreferenceSetting<Color> Moss { get; set; }

        [DataMember]
        public PreferenceSetting<Color> PastureHay { get; set; }

        [DataMember]
        public PreferenceSetting<Color> CultivatedCrops { get; set; }

        [DataMember]
        public PreferenceSetting<Color> WoodyWetlands { get; set; }

        [DataMember]
        public PreferenceSetting<Color> EmergentHerbaceousWetlands { get; set; }

        #endregion Portable Land Use Class Colors

        #region Constructor

        /// <summary>
        /// DataContractSerializer does not run constructors when it deserialises, so Initialize
        /// runs only for objects built in code; deserialised objects get their settings from the
        /// stream.
        /// </summary>
        public Nlcd2011LandUsePreferences()
        {
            Initialize();
        }

        /// <summary>
        /// The chained this() runs Initialize first, so every setting object exists before Copy
        /// writes the model's values into it.
        /// </summary>
        public Nlcd2011LandUsePreferences(INlcd2011LandUsePreferences model) :
            this()
        {
            Copy(model);
        }

        #endregion Constructor
        
        #region ISettings

        /// <summary>
        /// Fixed for all instances, unlike DisplayName and DisplayDescription, which are plain
        /// settable properties that are not data members.
        /// </summary>
        public string Key
        {
            get { return Nlcd2011LandUsePreferencesKey; }
        }
        public string DisplayName { get; set; }
        public string DisplayDescription { get; set; }
        
        /// <summary>
        /// Only an INlcd2011LandUsePreferences can be merged; any other ISettings type raises
        /// ArgumentException naming its full type. Merging is a full copy, not a per-field merge.
        /// </summary>
        public void MergeSettings(ISettings newSettings)
        {
            var converted = newSettings as INlcd2011LandUsePreferences;
            if (converted == null)
            {
                throw new ArgumentException("Trying to merge INlcd2011LandUsePreferences with wrong type: " + newSettings.GetType().FullName);
            }
            Copy(converted);
        }

        /// <summary>
        /// Every setting, opacity included, is returned to its default by the shared extension
        /// method.
        /// </summary>
        public void ResetToDefault()
        {
            this.ResetAllPreferenceSettingsToDefault();
        }

        #endregion ISettings

        #region INlcd2011Preferences

        /// <summary>
        /// Built on first access and then cached. The map holds the setting objects the properties
        /// held at that moment, so assigning a new object to a property later leaves the map
        /// pointing at the old one.
        /// </summary>
        public IDictionary<string, PreferenceSetting<Color>> NameToColorPreference
        {
            get
            {
                return _nameToColorPreference ??
                       (_nameToColorPreference = CreateNameToColorPreferenceMap());
            }
        }
        private IDictionary<string, PreferenceSetting<Color>> _nameToColorPreference;

        /// <summary>
        /// Falls back to NotAvailable when the name is not a key. For example, "OpenWater" returns
        /// the OpenWater setting, while "Water" returns NotAvailable.
        /// </summary>
        public PreferenceSetting<Color> GetColorPreferenceFor(string name)
        {
            PreferenceSetting<Color> result;
            return NameToColorPreference.TryGetValue(name, out result) ?
                 result :
                 NotAvailable;
        }

        /// <summary>
        /// Cached the same way as NameToColorPreference and holds references to the same setting
        /// objects.
        /// </summary>
        public IDictionary<byte, PreferenceSetting<Color>> ValueToColorPreference
        {
            get
            {
                return _valueToColorPreference ??
                       (_valueToColorPreference = CreateValueToColorPreferenceMap());
            }
        }
        private IDictionary<byte, PreferenceSetting<Color>> _valueToColorPreference;

        /// <summary>
        /// Byte 0x00 is mapped to NotAvailable explicitly, and any byte not in the map also returns
        /// NotAvailable. For example, 0x0B gives OpenWater, and 0x0D, which is not a key, gives
        /// NotAvailable.
        /// </summary>
        public PreferenceSetting<Color> GetColorPreferenceFor(byte value)
        {
            PreferenceSetting<Color> result;
            return ValueToColorPreference.TryGetValue(value, out result) ?
                 result :
                 NotAvailable;
        }

        #endregion INlcd2011Preferences

        #region Copy

        /// <summary>
        /// The model is checked with ThrowIfNull before anything is copied. The copy is done by an
        /// extension method that works over all preference settings, so no list of properties is
        /// kept here.
        /// </summary>
        public void Copy(INlcd2011LandUsePreferences model)
        {
            model.ThrowIfNull();
            this.CopyAllPreferenceSettingsFrom(model);
        }

        #endregion Copy
        
        #region IEquatable

        /// <summary>
        /// Compares values only, not setting objects, so two instances with separate but equal
        /// settings are equal. DisplayName and DisplayDescription are not compared.
        /// </summary>
        public bool Equals(INlcd2011LandUsePreferences other)
        {
            if (other == null)
                return false;
            // Opacity uses EqualsWithTolerance because it is a double; colours use exact Color
            // equality. The && chain stops at the first mismatch.
            return Opacity.Value.EqualsWithTolerance(other.Opacity.Value) &&
					  NotAvailable.Value.Equals(other.NotAvailable.Value) &&
				       OpenWater.Value.Equals(other.OpenWater.Value) &&
					    PerennialIceSnow.Value.Equals(other.PerennialIceSnow.Value) &&
				         DevelopedOpenSpace.Value.Equals(other.DevelopedOpenSpace.Value) &&
				          DevelopedLowIntensity.Value.Equals(other.DevelopedLowIntensity.Value) &&
				           DevelopedMediumIntensity.Value.Equals(other.DevelopedMediumIntensity.Value) &&
 				            DevelopedHighIntensity.Value.Equals(other.DevelopedHighIntensity.Value) &&
				             BarrenLandRockSandClay.Value.Equals(other.BarrenLandRockSandClay.Value) &&
				              ForestDeciduous.Value.Equals(other.ForestDeciduous.Value) &&
				               ForestEvergreen.Value.Equals(other.ForestEvergreen.Value) &&
				                ForestMixed.Value.Equals(other.ForestMixed.Value) &&
				                 ScrubDwarf.Value.Equals(other.ScrubDwarf.Value) &&
				                  ScrubShrub.Value.Equals(other.ScrubShrub.Value) &&
				                   HerbaceousGrassland.Value.Equals(other.HerbaceousGrassland.Value) &&
				                    HerbaceousSedge.Value.Equals(other.HerbaceousSedge.Value) &&
				                     Lichens.Value.Equals(other.Lichens.Value) &&
				                      Moss.Value.Equals(other.Moss.Value) &&
				                       PastureHay.Value.Equals(other.PastureHay.Value) &&
				                        CultivatedCrops.Value.Equals(other.CultivatedCrops.Value) &&
				                         WoodyWetlands.Value.Equals(other.WoodyWetlands.Value) &&
					                      EmergentHerbaceousWetlands.Value.Equals(other.EmergentHerbaceousWetlands.Value);
        }

        #endregion IEquatable

        #region Constructing Internal Maps

        /// <summary>
        /// Keys are spelled exactly like the property names and the Initialize tuple names, so a
        /// rename must change all three. The 21 entries match the 21 colour properties.
        /// </summary>
        private IDictionary<string, PreferenceSetting<Color>> CreateNameToColorPreferenceMap()
        {
            var result = new Dictionary<string, PreferenceSetting<Color>>
                         {
                             { "NotAvailable"             , NotAvailable },
                             { "OpenWater"                , OpenWater },
                             { "PerennialIceSnow"         , PerennialIceSnow },
                             { "DevelopedOpenSpace"       , DevelopedOpenSpace },
                             { "DevelopedLowIntensity"    , DevelopedLowIntensity },
                             { "DevelopedMediumIntensity" , DevelopedMediumIntensity },
                             { "DevelopedHighIntensity"   , DevelopedHighIntensity },
                             { "BarrenLandRockSandClay"   , BarrenLandRockSandClay },
                             { "ForestDeciduous"          , ForestDeciduous },
                             { "ForestEvergreen"          , ForestEvergreen },
                             { "ForestMixed"              , ForestMixed },
                             { "ScrubDwarf"               , ScrubDwarf },
                             { "ScrubShrub"               , ScrubShrub },
                             { "HerbaceousGrassland"      , HerbaceousGrassland },
                             { "HerbaceousSedge"          , HerbaceousSedge },
                             { "Lichens"                  , Lichens },
                             { "Moss"                     , Moss },
                             { "PastureHay"               , PastureHay },
                             { "CultivatedCrops"          , CultivatedCrops },
                             { "WoodyWetlands"            , WoodyWetlands },
                             { "EmergentHerbaceousWetlands",EmergentHerbaceousWetlands},
                         };
            // Wrapped read-only so callers cannot add or replace entries in the shared cached map.
            return new ReadOnlyDictionary<string, PreferenceSetting<Color>>(result);
        }

        /// <summary>
        /// Keys are raster byte values and each one points to one colour setting. Values not listed
        /// fall through to NotAvailable in GetColorPreferenceFor.
        /// </summary>
        private IDictionary<byte, PreferenceSetting<Color>> CreateValueToColorPreferenceMap()
        {
            var result = new Dictionary<byte, PreferenceSetting<Color>>();
            // Each key is assigned once. The indexer would silently overwrite a repeated key
            // instead of throwing as Add would.
            result[0x00]=NotAvailable;
            result[0x0B]=OpenWater;
            result[0x0C]=PerennialIceSnow;
            result[0x15]=DevelopedOpenSpace;
            result[0x16]=DevelopedLowIntensity;
            result[0x17]=DevelopedMediumIntensity;
            result[0x18]=DevelopedHighIntensity;
            result[0x1F]=BarrenLandRockSandClay;
            result[0x29]=ForestDeciduous;
            result[0x2A]=ForestEvergreen;
            result[0x2B]=ForestMixed;
            result[0x33]=ScrubDwarf;
            result[0x34]=ScrubShrub;
            result[0x47]=HerbaceousGrassland;
            result[0X48]=HerbaceousSedge;
            result[0X49]=Lichens;
            result[0X4A]=Moss;
            result[0X51]=PastureHay;
            result[0X52]=CultivatedCrops;
            result[0X5A]=WoodyWetlands;
            result[0X5F]=EmergentHerbaceousWetlands;
            return new ReadOnlyDictionary<byte, PreferenceSetting<Color>>(result);
        }

        #endregion Constructing Internal Maps

        #region Initializing Internal State

        /// <summary>
        /// Sets up Opacity and all colour settings with their defaults. It runs only from the
        /// parameterless constructor, which the copy constructor also chains to.
        /// </summary>
        private void Initialize()
        {
            // The arguments are the default value 0.75, the lower bound 0.0, the upper bound 1.0,
            // the name and the description.
            Opacity = new PreferenceSetting<double>
             (0.75,
                0.0,
                1.0,
                "Land Use Opacity",
                "Opacity [0,1.0] for all land use indicators");

            // Create the preference settings for each land use class
            var title2WordsMap = new List<Tuple<string, string, Color>>()
            {
                new Tuple<string, string, Color>("NotAvailable",              "Not Available",                Colors.Pink),
				new Tuple<string, string, Color>("OpenWater",                 "Open Water",                   Colors.Aqua),
				new Tuple<string, string, Color>("PerennialIceSnow",          "Perennial Ice Snow",           Colors.WhiteSmoke),
				new Tuple<string, string, Color>("DevelopedOpenSpace",        "Developed: Open Space",        Colors.LightGray),
				new Tuple<string, string, Color>("DevelopedLowIntensity",     "Developed: Low Intensity",     Colors.LightSlateGray),
				new Tuple<string, string, Color>("DevelopedMediumIntensity",  "Developed: Medium Intensity",  Colors.SlateGray),
				new Tuple<string, string, Color>("DevelopedHighIntensity",    "Developed: High Intensity",    Colors.DarkSlateGray),
				new Tuple<string, string, Color>("BarrenLandRockSandClay",    "Barren Land (Rock/Sand/Clay)", Colors.SandyBrown),
				new Tuple<string, string, Color>("ForestDeciduous",           "Forest Deciduous",             Colors.ForestGreen),
				new Tuple<string, string, Color>("ForestEvergreen",           "Forest Evergreen",             Colors.DarkGreen),
				new Tuple<string, string, Color>("ForestMixed",               "Forest Mixed",                 Colors.Green),
				new Tuple<string, string, Color>("ScrubDwarf",                "Scrub Dwarf",                  Colors.Brown),
				new Tuple<string, string, Color>("ScrubShrub",                "Scrub Shrub",                  Colors.Brown),
				new Tuple<string, string, Color>("HerbaceousGrassland",       "Herbaceous Grassland",         Colors.DarkOliveGreen),
				new Tuple<string, string, Color>("HerbaceousSedge",           "Herbaceous Sedge",             Colors.DarkOliveGreen),
				new Tuple<string, string, Color>("Lichens",                   "Lichens",                      Colors.LawnGreen),
				new Tuple<string, string, Color>("Moss",                      "Moss",                         Colors.GreenYellow),
				new Tuple<string, string, Color>("PastureHay",                "Pasture Hay",                  Colors.Goldenrod),
				new Tuple<string, string, Color>("CultivatedCrops",           "Cultivated Crops",             Colors.Gold),
				new Tuple<string, string, Color>("WoodyWetlands",             "Woody Wetlands",               Colors.Black),
				new Tuple<string, string, Color>("EmergentHerbaceousWetlands","Emergent Herbaceous Wetlands", Colors.DarkKhaki),
            };

            // The first item must be a property name of this type, the second is the display text
            // and the third is the default colour. ScrubDwarf and ScrubShrub share Brown, and
            // HerbaceousGrassland and HerbaceousSedge share DarkOliveGreen, so by default each
            // pair looks the same.
            foreach (var tuple in title2WordsMap)
            {
                // The display text is passed for both text arguments, so each colour setting's two
                // texts start out the same.
                var colorPreference = 
                 	new PreferenceSetting<Color>(tuple.Item3, 
					                             tuple.Item2, 
					                             tuple.Item2);
                // GetProperty looks up a public property by its exact name. If a tuple name does
                // not match a property, prop is null and SetValue throws, so renaming a property
                // without updating its tuple breaks construction.
                var prop = GetType().GetProperty(tuple.Item1);
				prop.SetValue(this, colorPreference, null);
            }
        }

        #endregion Initializing Internal State
    }
}
