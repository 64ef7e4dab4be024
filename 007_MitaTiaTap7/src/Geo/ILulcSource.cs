/*
 * A byte-valued Lulc raster looked up by WGS84 point, carrying its encoding.
 */
namespace MitaTia.Tap7.Geo
{
    public interface ILulcSource : IGeoRasterSource<byte>, IGeoRasterSourceDescriptor, System.IDisposable
    {
        byte Lookup(IWgs84Point pt);
        ILulcEncoding Encoding { get; }
    }
}
