/*
 * Lists the shapefile render modes; Auto is first and so is the zero default.
 */
namespace MitaTia.Tap7.Mapper.Types
{
    public enum ShapefileRenderModeType
    {
        Auto,
        HighQuality,
        LowQuality
    }
}
