/*
 * Declares a layer style that fills polygons in one colour and outlines them in another.
 */
using System.Windows.Media;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public interface ISimplePolygonStyle : ILayerStyle
    {
        Color FillColor { get; }

        Color OutlineColor { get; }
    }
}
