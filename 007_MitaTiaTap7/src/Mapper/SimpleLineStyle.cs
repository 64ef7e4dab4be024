/*
 * Holds a single line color for drawing line features.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of ISimpleLineStyle
    /// </summary>
    public class SimpleLineStyle : ISimpleLineStyle
    {
        #region Constructors

        /// <summary>
        /// No color is set here, so LineColor keeps the default Color value with all four channels
        /// zero, which is fully transparent black.
        /// </summary>
        public SimpleLineStyle ( )
        {
        }

        public SimpleLineStyle ( ISimpleLineStyle simpleLineStyle )
        {
            simpleLineStyle.ThrowIfNull ( );
            this.LineColor      = simpleLineStyle.LineColor;
        }

        public SimpleLineStyle ( System.Windows.Media.Color lineColor )
        {
            this.LineColor      = lineColor;
        }

        #endregion

        #region Properties

        public System.Windows.Media.Color LineColor
        {
            get;
            set;
        }

        #endregion

    }
}
