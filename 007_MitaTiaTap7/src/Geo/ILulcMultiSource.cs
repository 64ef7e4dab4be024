/*
 * Combines Lulc sources added either as ready sources or as file paths opened with a given
 * encoding and factory; Lookup_m also returns which source answered.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface ILulcMultiSource : ILulcSource, IGeoRasterSource<byte>, IGeoRasterSourceDescriptor, System.IDisposable
    {
        void Add(IList<ILulcSource> sourceList);
        void Add(IList<string> sourceList, ILulcEncoding encoding, ILulcFactory factory);
        byte Lookup_m(IWgs84Point pt, out ILulcSource pointSource);
        bool IsEmpty { get; }
    }
}
