/*
 * Declares a layer drawn from a shapefile path, with an opacity, a render mode, and optional mouse
 * tips taken from one field. It keeps a list of styles next to a single ActiveStyle.
 */
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public interface IShapefileLayer : ILayer
    {
        string ShapefilePath { get; }

        int Opacity { get; }

        ShapefileRenderModeType ShapefileRenderMode { get; }

        bool UseMouseTips { get; }

        string MouseTipField { get; }

        ILayerStyle ActiveStyle { get; }

        System.Collections.Generic.IList<ILayerStyle> Styles { get; }
    }
}
