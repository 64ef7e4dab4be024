/*
 * Styles a layer by a field name and a list of unique values, each tying one value of that field
 * to a color.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This is the class that implements ILayerStyle with a list of unique values
    /// </summary>
    public class UniqueValueStyleX : IUniqueValueStyle
    {
        #region Constructors

        public UniqueValueStyleX ( )
        {
            // UniqueValues stays null after this constructor, so callers must assign a list before
            // reading from it.
            this.FieldName              = string.Empty;
        }

        public UniqueValueStyleX ( IUniqueValueStyle uniqueValueStyle )
        {
            uniqueValueStyle.ThrowIfNull ( );
            this.FieldName              = uniqueValueStyle.FieldName;
            // Shares the source's list instance, so entries added or removed through one style
            // appear in the other.
            this.UniqueValues           = uniqueValueStyle.UniqueValues;
        }

        public UniqueValueStyleX ( string fieldName, IList<IUniqueValue> uniqueValues )
        {
            this.FieldName              = fieldName;
            this.UniqueValues           = uniqueValues;
        }

        #endregion

        #region Properties

        public string FieldName
        {
            get;
            set;
        }

        public IList<IUniqueValue> UniqueValues
        {
            get;
            set;
        }

        #endregion
    }
}
