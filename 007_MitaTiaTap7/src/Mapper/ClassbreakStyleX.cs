/*
 * Styles a layer by a field name and a list of class breaks.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class implements the ILayerStyle with a list of classbreaks
    /// </summary>
    public class ClassbreakStyleX : IClassbreakStyle
    {
        #region Constructors

        public ClassbreakStyleX ( )
        {
            // Classbreaks is left null here, so callers must assign a list before reading from it.
            this.FieldName              = string.Empty;
        }

        public ClassbreakStyleX ( IClassbreakStyle classbreakStyle )
        {
            classbreakStyle.ThrowIfNull ( );
            this.FieldName              = classbreakStyle.FieldName;
            // The copy shares the source's list instance, so breaks added or removed through
            // either object show in both.
            this.Classbreaks            = classbreakStyle.Classbreaks;
        }

        public ClassbreakStyleX ( string fieldName, IList<IClassbreak> classbreaks )
        {
            this.FieldName              = fieldName;
            this.Classbreaks            = classbreaks;
        }

        #endregion

        #region Properties

        public string FieldName
        {
            get;
            set;
        }

        public IList<IClassbreak> Classbreaks
        {
            get;
            set;
        }

        #endregion
    }
}
