/*
 * Holds the fill and outline colors for drawing polygons.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of ISimplePolygonStyle
    /// </summary>
    public class SimplePolygonStyle :   ISimplePolygonStyle
    {
        #region Constructors

        public SimplePolygonStyle ( )
        {
            // Both colors start gray, unlike SimpleLineStyle, whose default constructor leaves its
            // color at the transparent default.
            this.FillColor              = System.Windows.Media.Colors.Gray;
            this.OutlineColor           = System.Windows.Media.Colors.Gray;
        }

        public SimplePolygonStyle ( ISimplePolygonStyle simplePolygonStyle )
        {
            simplePolygonStyle.ThrowIfNull ( );
            // Colors are structs, so after ThrowIfNull this copies their values, and later changes
            // to the source do not reach this instance.
            this.FillColor              = simplePolygonStyle.FillColor;
            this.OutlineColor           = simplePolygonStyle.OutlineColor;
        }

        public SimplePolygonStyle ( System.Windows.Media.Color fillColor, System.Windows.Media.Color outlineColor )
        {
            this.FillColor              = fillColor;
            this.OutlineColor           = outlineColor;
        }

        #endregion

        #region Properties

        public System.Windows.Media.Color FillColor
        {
            get;
            set;
        }

        public System.Windows.Media.Color OutlineColor
        {
            get;
            set;
        }

        #endregion
    }
}
