/*
 * Holds colors and stroke thicknesses for several drawn items, a second Ge-prefixed set of the
 * same, an autodraw flag with a point limit, and the last transmit and receive facility ids. Each
 * visual value is a PreferenceSetting whose default comes from the constructor. ResetToDefault and
 * Copy reach these settings through the reflection helpers in PreferenceSettingExtensions, so they
 * pick up a new PreferenceSetting property without further code. MergeSettings and the copy
 * constructor both route through Copy. Copy moves only current values and leaves each setting's
 * default, bounds and display texts as the constructor built them.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Media;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Domain
{
    /// <summary>
    /// Marks the type for data contract serialization; only the DataMember properties below take
    /// part, so Key, DisplayName and DisplayDescription are left out.
    /// </summary>
    [DataContract]
    public class PathStudyPreferences : IPathStudyPreferences
    {
        /// <summary>
        /// Returned by Key, so every instance reports the same settings key.
        /// </summary>
        public const string PathStudyPreferencesKey = "PathStudyPreferences";

        /// <summary>
        /// Each thickness setting has a default of 2 and bounds of 1 to 10, except
        /// GeLosStrokeThickness. That one uses the overload without bounds, so its Minimum and
        /// Maximum stay null. Display names and descriptions start empty.
        /// </summary>
        public PathStudyPreferences()
        {
            ChartBackgroundColor = new PreferenceSetting<Color>(Colors.White, string.Empty,
                                                                string.Empty);
            EarthColor = new PreferenceSetting<Color>(Colors.Blue, string.Empty, string.Empty);
            EarthStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty, string.Empty);
            FresnelColor = new PreferenceSetting<Color>(Colors.Navy, string.Empty, string.Empty);
            FresnelStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                   string.Empty);
            RfPathColor = new PreferenceSetting<Color>(Colors.DarkRed, string.Empty, string.Empty);
            RfPathStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty, string.Empty);
            RxAntennaColor = new PreferenceSetting<Color>(Colors.Black, string.Empty, string.Empty);
            RxAntennaStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                     string.Empty);
            TopoColor = new PreferenceSetting<Color>(Colors.DarkGreen, string.Empty, string.Empty);
            TopoStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty, string.Empty);
            TxAntennaColor = new PreferenceSetting<Color>(Colors.Black, string.Empty, string.Empty);
            TxAntennaStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                     string.Empty);

            // The Ge-prefixed settings are a separate set of colors and thicknesses from the ones
            // above, and they are reset, copied and compared the same way.
            GeLosColor = new PreferenceSetting<Color>(Colors.DarkRed, string.Empty, string.Empty);
            GeLosStrokeThickness = new PreferenceSetting<double>(2, string.Empty, string.Empty);
            GeFresnelColor = new PreferenceSetting<Color>(Colors.Navy, string.Empty, string.Empty);
            GeFresnelStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                     string.Empty);

            GeGroundPathColor = new PreferenceSetting<Color>(Colors.Orange, string.Empty,
                                                             string.Empty);
            GeGroundPathStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                       string.Empty);
            GeRxTowerColor = new PreferenceSetting<Color>(Colors.Black, string.Empty, string.Empty);
            GeRxTowerStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                     string.Empty);
            GeTxTowerColor = new PreferenceSetting<Color>(Colors.Black, string.Empty, string.Empty);
            GeTxTowerStrokeThickness = new PreferenceSetting<double>(2, 1, 10, string.Empty,
                                                                     string.Empty);

            // Default 1500 points, with bounds of 1 to 1,000,000 stored on the setting; nothing
            // here checks a value against them.
            MaximumAutodrawPathPoints = new PreferenceSetting<int>(1500, 1, 1000000, string.Empty,
                                                                  string.Empty);

            Autodraw = new PreferenceSetting<bool>(true, string.Empty, string.Empty);
        }

        /// <summary>
        /// Runs the parameterless constructor first so every setting object exists before Copy
        /// writes into it; the reflection copy calls GetType on each target setting and would fail
        /// on a null one.
        /// </summary>
        public PathStudyPreferences(IPathStudyPreferences model) : this()
        {
            Copy(model);
        }

        #region IPathStudyPreferences Members

        /// <summary>
        /// Every setting is a DataMember, but PreferenceSetting serializes only its Value and
        /// DefaultValue, so display texts and bounds are not stored with it.
        /// </summary>
        [DataMember] public PreferenceSetting<Color> ChartBackgroundColor { get; set; }
        [DataMember] public PreferenceSetting<Color> EarthColor { get; set; }
        [DataMember] public PreferenceSetting<double> EarthStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> FresnelColor { get; set; }
        [DataMember] public PreferenceSetting<double> FresnelStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> RfPathColor { get; set; }
        [DataMember] public PreferenceSetting<double> RfPathStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> RxAntennaColor { get; set; }
        [DataMember] public PreferenceSetting<double> RxAntennaStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> TopoColor { get; set; }
        [DataMember] public PreferenceSetting<double> TopoStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> TxAntennaColor { get; set; }
        [DataMember] public PreferenceSetting<double> TxAntennaStrokeThickness { get; set; }

        [DataMember] public PreferenceSetting<Color> GeLosColor { get; set; }
        [DataMember] public PreferenceSetting<double> GeLosStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> GeFresnelColor { get; set; }
        [DataMember] public PreferenceSetting<double> GeFresnelStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> GeGroundPathColor { get; set; }
        [DataMember] public PreferenceSetting<double> GeGroundPathStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> GeRxTowerColor { get; set; }
        [DataMember] public PreferenceSetting<double> GeRxTowerStrokeThickness { get; set; }
        [DataMember] public PreferenceSetting<Color> GeTxTowerColor { get; set; }
        [DataMember] public PreferenceSetting<double> GeTxTowerStrokeThickness { get; set; }

        /// <summary>
        /// These are plain nullable ids, not PreferenceSetting, so the reflection helpers skip
        /// them: ResetToDefault leaves them unchanged and Copy handles them separately.
        /// </summary>
        [DataMember] public Guid? LastPathTransmitFixedFacility { get; set; }
        [DataMember] public Guid? LastPathReceiveFixedFacility { get; set; }

        [DataMember] public PreferenceSetting<int> MaximumAutodrawPathPoints { get; set; }
        [DataMember] public PreferenceSetting<bool> Autodraw { get; set; }

        #endregion

        #region ISettings Members

        public string Key { get { return PathStudyPreferencesKey; } }
        /// <summary>
        /// Neither serialized nor touched by Copy or ResetToDefault.
        /// </summary>
        public string DisplayName { get; set; }
        public string DisplayDescription { get; set; }

        #endregion

        /// <summary>
        /// Accepts any ISettings but works only when it is an IPathStudyPreferences. Other types
        /// raise ArgumentException naming the type, and a null argument fails with
        /// NullReferenceException while that message is built.
        /// </summary>
        public void MergeSettings(ISettings newSettings)
        {
            var mergePrefSettings = newSettings as IPathStudyPreferences;
            if (mergePrefSettings == null)
            {
                throw new ArgumentException("Trying to merge IPathStudyPreferences with wrong type: " +
                                            newSettings.GetType().FullName);
            }
            Copy(mergePrefSettings);
        }

        /// <summary>
        /// Calls ResetToDefault on every public PreferenceSetting property, setting each Value back
        /// to its DefaultValue; the facility ids keep their values.
        /// </summary>
        public void ResetToDefault()
        {
            this.ResetAllPreferenceSettingsToDefault();
        }

        /// <summary>
        /// Copies each setting's Value by property name, but not its default or bounds. A facility
        /// id is taken only when the model has one, so copying from a model with a null receive id
        /// keeps the current receive id.
        /// </summary>
        public void Copy(IPathStudyPreferences model)
        {
            model.ThrowIfNull();

            this.CopyAllPreferenceSettingsFrom(model);

            // These HasValue guards let Copy set an id but never clear it back to null.
            if (model.LastPathReceiveFixedFacility.HasValue)
                LastPathReceiveFixedFacility = model.LastPathReceiveFixedFacility;
            if (model.LastPathTransmitFixedFacility.HasValue)
                LastPathTransmitFixedFacility = model.LastPathTransmitFixedFacility;
        }

        /// <summary>
        /// Compares current values only: colors with Equals, thicknesses with EqualsWithTolerance,
        /// and the point limit exactly. Autodraw, the facility ids and all defaults take no part,
        /// so two instances differing only in Autodraw compare equal. A null setting on either side
        /// throws NullReferenceException.
        /// </summary>
        public bool Equals(IPathStudyPreferences other)
        {
            if (other == null) return false;

            return ChartBackgroundColor.Value.Equals(other.ChartBackgroundColor.Value)
                && EarthColor.Value.Equals(other.EarthColor.Value)
                && EarthStrokeThickness.Value.EqualsWithTolerance(other.EarthStrokeThickness.Value)
                && FresnelColor.Value.Equals(other.FresnelColor.Value)
                && FresnelStrokeThickness.Value.EqualsWithTolerance(other.FresnelStrokeThickness.Value)
                && RfPathColor.Value.Equals(other.RfPathColor.Value)
                && RfPathStrokeThickness.Value.EqualsWithTolerance(other.RfPathStrokeThickness.Value)
                && RxAntennaColor.Value.Equals(other.RxAntennaColor.Value)
                && RxAntennaStrokeThickness.Value.EqualsWithTolerance(
                    other.RxAntennaStrokeThickness.Value)
                && TopoColor.Value.Equals(other.TopoColor.Value)
                && TopoStrokeThickness.Value.EqualsWithTolerance(other.TopoStrokeThickness.Value)
                && TxAntennaColor.Value.Equals(other.TxAntennaColor.Value)
                && TxAntennaStrokeThickness.Value.EqualsWithTolerance(
                    other.TxAntennaStrokeThickness.Value)
                && GeLosColor.Value.Equals(other.GeLosColor.Value)
                && GeLosStrokeThickness.Value.EqualsWithTolerance(other.GeLosStrokeThickness.Value)
                && GeFresnelColor.Value.Equals(other.GeFresnelColor.Value)
                && GeFresnelStrokeThickness.Value.EqualsWithTolerance(
                    other.GeFresnelStrokeThickness.Value)
                && GeGroundPathColor.Value.Equals(other.GeGroundPathColor.Value)
                && GeGroundPathStrokeThickness.Value.EqualsWithTolerance(
                    other.GeGroundPathStrokeThickness.Value)
                && GeRxTowerColor.Value.Equals(other.GeRxTowerColor.Value)
                && GeRxTowerStrokeThickness.Value.EqualsWithTolerance(
                    other.GeRxTowerStrokeThickness.Value)
                && GeTxTowerColor.Value.Equals(other.GeTxTowerColor.Value)
                && GeTxTowerStrokeThickness.Value.EqualsWithTolerance(
                    other.GeTxTowerStrokeThickness.Value)

                && MaximumAutodrawPathPoints.Value.Equals(other.MaximumAutodrawPathPoints.Value);
        }
    }
}
