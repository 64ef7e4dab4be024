/*
 * Maps one field value, kept as a string, to a WPF color and a description for unique-value
 * styling.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    public class UniqueValue : IUniqueValue
    {
        #region Constructors

        /// <summary>
        /// Defaults to an empty value string, gray and an empty description.
        /// </summary>
        public UniqueValue ( )
        {
            this.UniqueValueString              = string.Empty;
            this.UniqueValueColor               = System.Windows.Media.Colors.Gray;
            this.Description                    = string.Empty;
        }

        public UniqueValue ( IUniqueValue uniqueValue )
        {
            uniqueValue.ThrowIfNull ( );
            // Copies the values after ThrowIfNull. The strings are immutable and the color is a
            // struct, so the new object shares no changeable state with the source.
            this.UniqueValueString              = uniqueValue.UniqueValueString;
            this.UniqueValueColor               = uniqueValue.UniqueValueColor;
            this.Description                    = uniqueValue.Description;
        }

        public UniqueValue ( string uniqueValueString, System.Windows.Media.Color uniqueValueColor, string description )
        {
            // Stored as given; nothing checks that the string is unique among other UniqueValue
            // entries.
            this.UniqueValueString              = uniqueValueString;
            this.UniqueValueColor               = uniqueValueColor;
            this.Description                    = description;
        }

        #endregion

        #region Properties

        public string UniqueValueString
        {
            get;
            set;
        }

        public System.Windows.Media.Color UniqueValueColor
        {
            get;
            set;
        }

        public string Description
        {
            get;
            set;
        }

        #endregion
    }
}
