/*
 * Describes a raster source: description and details text, absolute source URI, pixel width and
 * height, and circumscribed and inscribed extents.
 */
namespace MitaTia.Tap7.Geo
{
    public interface IGeoRasterSourceDescriptor
    {
        string Description { get; }
        string Details { get; }
        System.Uri DataSourceAbsoluteUri { get; }
        double PixelWidth { get; }
        double PixelHeight { get; }
        IGeoBoundingBox CircumscribedExtent { get; }
        IGeoBoundingBox InscribedExtent { get; }
    }
}
