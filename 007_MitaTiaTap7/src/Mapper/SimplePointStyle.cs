/*
 * Describes how points are marked on a map: a marker type, a WPF color and a marker size as an
 * int.
 */
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public class SimplePointStyle : ISimplePointStyle
    {
        #region Constructors

        /// <summary>
        /// Defaults to a gray circle marker of size 12. The other two constructors set no defaults
        /// of their own.
        /// </summary>
        public SimplePointStyle ( )
        {
            this.PointMarker        = PointMarkerType.CircleMarker;
            this.MarkerColor        = System.Windows.Media.Colors.Gray;
            this.MarkerSize         = 12;
        }

        public SimplePointStyle ( ISimplePointStyle simplePointStyle )
        {
            simplePointStyle.ThrowIfNull ( );
            this.PointMarker        = simplePointStyle.PointMarker;
            this.MarkerColor        = simplePointStyle.MarkerColor;
            // Copies the values after ThrowIfNull. The color and size are value types, so they are
            // copied and not shared with the source.
            this.MarkerSize         = simplePointStyle.MarkerSize;
        }

        public SimplePointStyle ( PointMarkerType   pointMarker, 
                                  System.Windows.Media.Color    markerColor, 
                                  int               markerSize )
        {
            this.PointMarker        = pointMarker;
            this.MarkerColor        = markerColor;
            // MarkerSize is stored as given; zero or negative sizes are not rejected.
            this.MarkerSize         = markerSize;
        }

        #endregion

        #region Properties

        public PointMarkerType  PointMarker
        {
            get;
            set;
        }

        public System.Windows.Media.Color MarkerColor
        {
            get;
            set;
        }

        public int              MarkerSize
        {
            get;
            set;
        }


        #endregion
    }
}
