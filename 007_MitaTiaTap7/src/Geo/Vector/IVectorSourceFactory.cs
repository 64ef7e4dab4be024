/*
 * Declares a factory that opens an IVectorSource from a path string. It also checks a file path
 * with IsSupportedFileExtension, lists the supported GeoFileFormat values and exposes an
 * ISpatialReferenceFactory.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorSourceFactory
    {
        bool IsSupportedFileExtension(string filepath);

        IEnumerable<GeoFileFormat> SupportedFormats { get; }

        ISpatialReferenceFactory SpatialReferenceFactory { get; }

        IVectorSource CreateSource(string path);
    }
}
