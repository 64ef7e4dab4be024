/*
 * Declares a layer style that draws lines in one WPF Color.
 */
using MitaTia.Tap7.Mapper.Types;
using System.Windows.Media;

namespace MitaTia.Tap7.Mapper
{
    public interface ISimpleLineStyle : ILayerStyle
    {
        Color LineColor { get; }
    }
}
