/*
 * Display settings for one map layer: its shape type, file type, file name and description, an
 * IsActive flag, and WPF colors, outline width, point symbol type and size, line and hatch styles
 * and opacity.
 */
using System.Windows.Media;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IMapLayerSetting
    {
        string ShapeType { get; set; }

        string LayerFileType { get; set; }
        string FileName { get; set; }
        string Description { get; set; }
        bool IsActive { get; set; }

        Color FillColor { get; set; }
        Color HatchColor { get; set; }
        Color OutlineColor { get; set; }
        int OutlineWidth { get; set; }
        string PointSymbolType { get; set; }
        int PointSymbolSize { get; set; }
        string LineStyle { get; set; }
        string AreaHatchStyle { get; set; }
        double Opacity { get; set; }

    }
}
