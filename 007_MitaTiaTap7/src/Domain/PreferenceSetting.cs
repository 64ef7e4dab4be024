/*
 * Wraps one struct-typed preference value with its default, optional bounds and display texts, and
 * raises a property-changed notification from each settable property. Only Value and DefaultValue
 * are serialized.
 */
using System.Runtime.Serialization;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;

namespace MitaTia.Tap7.Domain
{
    [DataContract]
    public class PreferenceSetting<T> : SimplestInpcBase where T : struct
    {
        /// <summary>
        /// These are the names passed to RaisePropertyChanged; each must match its property name
        /// for listeners to see the right property.
        /// </summary>
        public const string ValueInpc = "Value";
        public const string DefaultValueInpc = "DefaultValue";
        public const string DisplayNameInpc = "DisplayName";
        public const string DisplayDescriptionInpc = "DisplayDescription";
        public const string DisplayGroupInpc = "DisplayGroup";

        private T _value;
        private T _defaultValue;
        private string _displayName;
        private string _displayDescription;
        private string _displayGroup;

        /// <summary>
        /// Leaves Value and DefaultValue at default(T) and both bounds null.
        /// </summary>
        public PreferenceSetting()
        {
        }

        /// <summary>
        /// The given value becomes both the current and the default value, so ResetToDefault
        /// returns to it.
        /// </summary>
        public PreferenceSetting(T value, string displayName, string displayDescription)
        {
            _value = _defaultValue = value;
            _displayDescription = displayDescription;
            _displayName = displayName;
        }

        /// <summary>
        /// Minimum and Maximum are only stored; the Value setter does not check or clamp against
        /// them.
        /// </summary>
        public PreferenceSetting(T value, T? minimum, T? maximum, string displayName, string displayDescription)
        {
            _value = _defaultValue = value;
            Minimum = minimum;
            Maximum = maximum;
            _displayDescription = displayDescription;
            _displayName = displayName;
        }

        [DataMember]
        public T Value
        {
            get
            {
                return _value;
            }

            // Raises a change notification on every set, even when the new value equals the old
            // one.
            set
            {
                _value = value;
                RaisePropertyChanged(ValueInpc);
            }
        }

        [DataMember]
        public T DefaultValue
        {
            get
            {
                return _defaultValue;
            }

            set
            {
                _defaultValue = value;
                RaisePropertyChanged(DefaultValueInpc);
            }
        }

        public string DisplayName
        {
            get
            {
                return _displayName;
            }

            set
            {
                _displayName = value;
                RaisePropertyChanged(DisplayNameInpc);
            }
        }

        public string DisplayDescription
        {
            get
            {
                return _displayDescription;
            }

            set
            {
                _displayDescription = value;
                RaisePropertyChanged(DisplayDescriptionInpc);
            }

        }

        public string DisplayGroup
        {
            get
            {
                return _displayGroup;
            }

            set
            {
                _displayGroup = value;
                RaisePropertyChanged(DisplayGroupInpc);
            }
        }

        /// <summary>
        /// Not serialized, and settable only from the constructors and Copy.
        /// </summary>
        public T? Minimum { get; private set; }
        public T? Maximum { get; private set; }

        /// <summary>
        /// Goes through the Value setter, so a notification is raised even if Value already equals
        /// DefaultValue.
        /// </summary>
        public void ResetToDefault()
        {
            Value = DefaultValue;
        }

        /// <summary>
        /// Copies every field, bounds included. Value is written last, so a listener on Value sees
        /// the other fields already updated.
        /// </summary>
        public void Copy(PreferenceSetting<T> otherProp)
        {
            otherProp.ThrowIfNull();

            DefaultValue = otherProp.DefaultValue;
            DisplayDescription = otherProp.DisplayDescription;
            DisplayGroup = otherProp.DisplayGroup;
            DisplayName = otherProp.DisplayName;

            Maximum = otherProp.Maximum;
            Minimum = otherProp.Minimum;
            Value = otherProp.Value;
        }
    }
}
