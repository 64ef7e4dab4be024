/*
 * Holds the user's unit choices, angle format, elevation and land-use portfolio ids, elevation
 * interpolator and no-data value. Each property raises a property-changed notification only when
 * its value actually changes. Unit setters reject null and unsupported units before they compare
 * values. The constructor fills in defaults through ResetToDefault. MergeSettings copies another
 * IUserSettings in, keeping the current strings where the source has null.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain
{
    [DataContract]
    public class UserSettings : SimplestInpcBase, IUserSettings
    {
        #region Static Members

        /// <summary>
        /// Returned by Key for every instance.
        /// </summary>
        public const string UserSettingsKey = "UserSettings";

        #endregion

        #region Backing Fields

        /// <summary>
        /// Holds the enum's default value until the constructor's ResetToDefault sets DecDeg.
        /// </summary>
        AngleFormat _angleFormatting;
        private string _longLengthUnits;
        private string _shortLengthUnits;
        private string _defaultPropagationModelName;
        private string _gainUnits;
        private string _powerUnits;
        private string _signalStrengthUnits;
        private Guid? _landUsePortfolioId;
        private Guid? _elevationPortfolioId;
        private string _elevationInterpolator;
        private double _elevationNodataValue;

        #endregion

        #region IUserSettings Members

        [DataMember]
        public Guid? ElevationPortfolioId
        {
            get
            {
                return _elevationPortfolioId;
            }

            set
            {
                // Nullable Equals treats two nulls as equal, so setting null over null raises
                // nothing.
                if (value.Equals(_elevationPortfolioId))
                    return;
                _elevationPortfolioId = value;
                RaisePropertyChanged("ElevationPortfolioId");
            }
        }

        [DataMember]
        public string ElevationInterpolator
        {
            get
            {
                return _elevationInterpolator;
            }

            set
            {
                if (string.Equals(_elevationInterpolator, value)) return;
                _elevationInterpolator = value;
                RaisePropertyChanged("ElevationInterpolator");
            }
        }

        /// <summary>
        /// Plain auto-property with no notification; it is null after construction unless a merge
        /// supplies a value.
        /// </summary>
        [DataMember]
        public string DefaultElevationInterpolator { get; set; }

        [DataMember]
        public double ElevationNodataValue_m
        {
            get
            {
                return _elevationNodataValue;
            }

            set
            {
                // Compared with a tolerance, so a change smaller than that tolerance is dropped
                // without notification.
                if (value.EqualsWithTolerance(_elevationNodataValue)) return;
                _elevationNodataValue = value;
                RaisePropertyChanged("ElevationNodataValue_m");
            }
        }

        [DataMember]
        public Guid? LandUsePortfolioId
        {
            get
            {
                return _landUsePortfolioId;
            }

            set
            {
                if (value.Equals(_landUsePortfolioId))
                    return;
                _landUsePortfolioId = value;
                RaisePropertyChanged("LandUsePortfolioId");
            }
        }

        [DataMember]
        public string ShortLengthUnits
        {
            get
            {
                return _shortLengthUnits;
            }

            set
            {
                // Null throws first, then unsupported units throw ArgumentException; only a valid,
                // different value is stored and announced.
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(Length.AreShortUnitsSupported(value), "ShortLengthUnits");
                if (string.Equals(value, _shortLengthUnits)) return;
                _shortLengthUnits = value;
                RaisePropertyChanged("ShortLengthUnits");
            }
        }

        [DataMember]
        public string LongLengthUnits
        {
            get
            {
                return _longLengthUnits;
            }

            set
            {
                value.ThrowIfNull();
                // Long units are checked with AreUnitsSupported, a different check from the
                // short-unit setter's AreShortUnitsSupported.
                Validate.Require<ArgumentException>(Length.AreUnitsSupported(value), "LongLengthUnits");
                if (string.Equals(value, _longLengthUnits)) return;
                _longLengthUnits = value;
                RaisePropertyChanged("LongLengthUnits");
            }
        }

        [DataMember]
        public AngleFormat AngleFormatting
        {
            get
            {
                return _angleFormatting;
            }

            set
            {
                if (value == _angleFormatting) return;
                _angleFormatting = value;
                RaisePropertyChanged("AngleFormatting");
            }
        }

        [DataMember]
        public string DefaultPropagationModelName
        {
            get
            {
                return _defaultPropagationModelName;
            }

            // Rejects null but runs no support check; ResetToDefault never sets it, so it stays
            // null until a merge provides a value.
            set
            {
                value.ThrowIfNull();
                if (string.Equals(value, _defaultPropagationModelName)) return;
                _defaultPropagationModelName = value;
                RaisePropertyChanged("DefaultPropagationModelName");
            }
        }

        [DataMember]
        public string GainUnits
        {
            get
            {
                return _gainUnits;
            }

            // The gain, power and signal-strength setters follow the same order: null check,
            // support check, then equality check.
            set
            {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(AntennaGain.AreUnitsSupported(value), "GainUnits");
                if (string.Equals(value, _gainUnits)) return;
                _gainUnits = value;
                RaisePropertyChanged("GainUnits");
            }
        }

        [DataMember]
        public string PowerUnits
        {
            get
            {
                return _powerUnits;
            }

            set
            {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(Power.AreUnitsSupported(value), "PowerUnits");
                if (string.Equals(value, _powerUnits)) return;
                _powerUnits = value;
                RaisePropertyChanged("PowerUnits");
            }
        }

        [DataMember]
        public string SignalStrengthUnits
        {
            get
            {
                return _signalStrengthUnits;
            }

            set
            {
                value.ThrowIfNull();
                Validate.Require<ArgumentException>(SignalStrength.AreUnitsSupported(value), "SignalStrengthUnits");
                if (string.Equals(value, _signalStrengthUnits)) return;
                _signalStrengthUnits = value;
                RaisePropertyChanged("SignalStrengthUnits");
            }
        }
        #endregion

        #region ISettings Members

        public string Key
        {
            get { return UserSettingsKey; }
        }

        /// <summary>
        /// Neither serialized nor set by ResetToDefault or MergeSettings.
        /// </summary>
        public string DisplayName { get; set; }

        public string DisplayDescription { get; set; }

        #endregion

        #region ISettings Methods

        /// <summary>
        /// Rejects any ISettings that is not an IUserSettings with ArgumentException; a null
        /// argument fails with NullReferenceException while the message is built.
        /// </summary>
        public void MergeSettings(ISettings newSettings)
        {
            var mergeUserSettings = newSettings as IUserSettings;
            if (mergeUserSettings == null)
            {
                throw new ArgumentException("Trying to merge IUserSettings with wrong type: " +
                                            newSettings.GetType().FullName);
            }
            // The argument's static type is IUserSettings, so this call binds to the typed
            // overload below, not back to this method.
            MergeSettings(mergeUserSettings);
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Goes through the validating setters, so each default unit must pass its own support
        /// check or construction throws.
        /// </summary>
        public UserSettings()
        {
            ResetToDefault();
        }

        /// <summary>
        /// Resets the units, the interpolator, the no-data value and the angle format; the
        /// portfolio ids, DefaultPropagationModelName and DefaultElevationInterpolator keep their
        /// values.
        /// </summary>
        public void ResetToDefault()
        {
            GainUnits = AntennaGain.DefaultUnits;
            LongLengthUnits = Length.DefaultLongUnits;
            ShortLengthUnits = Length.DefaultShortUnits;
            PowerUnits = Power.DefaultUnits;
            SignalStrengthUnits = SignalStrength.DefaultUnits;

			// Takes DefaultElevationInterpolator, which is null during construction, so the
			// interpolator starts as null.
			ElevationInterpolator = DefaultElevationInterpolator;
            ElevationNodataValue_m = 0;
		    AngleFormatting = AngleFormat.DecDeg;
        }

        /// <summary>
        /// String settings keep their current value when the source has null, but the no-data
        /// value, both portfolio ids and AngleFormatting are copied as they are. For example, a
        /// null source ElevationPortfolioId over a current id sets it to null and raises a
        /// notification. The setters run in this order, so an unsupported unit throws partway
        /// through and leaves the earlier fields already changed.
        /// </summary>
        public void MergeSettings(IUserSettings newSettings)
        {
            DefaultElevationInterpolator = (newSettings.DefaultElevationInterpolator ?? DefaultElevationInterpolator);

            if (newSettings.DefaultPropagationModelName != null)
                DefaultPropagationModelName = newSettings.DefaultPropagationModelName;
            ElevationNodataValue_m = newSettings.ElevationNodataValue_m;
	        // Falls back to this object's current interpolator, not to the
	        // DefaultElevationInterpolator merged just above.
	        ElevationInterpolator = newSettings.ElevationInterpolator ?? ElevationInterpolator;
            ElevationPortfolioId = newSettings.ElevationPortfolioId;
            GainUnits = newSettings.GainUnits ?? GainUnits;
            LandUsePortfolioId = newSettings.LandUsePortfolioId;
            LongLengthUnits = newSettings.LongLengthUnits ?? LongLengthUnits;
            PowerUnits = newSettings.PowerUnits ?? PowerUnits;
            ShortLengthUnits = newSettings.ShortLengthUnits ?? ShortLengthUnits;
            SignalStrengthUnits = newSettings.SignalStrengthUnits ?? SignalStrengthUnits;
            AngleFormatting = newSettings.AngleFormatting;
        }

        #endregion
    }
}
