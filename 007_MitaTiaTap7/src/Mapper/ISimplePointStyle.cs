/*
 * Declares a layer style that draws points with one PointMarkerType, one Color and an integer
 * marker size.
 */
using MitaTia.Tap7.Mapper.Types;
using System.Windows.Media;

namespace MitaTia.Tap7.Mapper
{
    public interface ISimplePointStyle : ILayerStyle
    {
        PointMarkerType PointMarker { get; }

        Color MarkerColor { get; }

        int MarkerSize { get; }
    }
}
