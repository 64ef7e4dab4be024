/*
 * Creates Lulc sources from files, one at a time or as a multi-source, each with an explicit
 * encoding that may be the default one, looked up by scheme name, or found from a file name.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface ILulcFactory
    {
        ILulcEncoding DefaultEncoding { get; }
        ILulcEncoding GetEncodingFromSchemeName(string schemeName);
        ILulcEncoding GetEncodingFromFileName(string filename);

        IEnumerable<GeoFileFormat> SupportedFormats { get; }

        ISpatialReferenceFactory SpatialReferenceFactory { get; }

        bool IsSupportedFileExtension(string filepath);

        ILulcSource CreateSourceFromFile(string filepath, ILulcEncoding encoding);
        ILulcMultiSource CreateMultiSourceFromFiles(IEnumerable<string> fileset, ILulcEncoding encoding);
    }
}
