/*
 * Builds elevation sources from file paths, one file at a time or a set combined into a
 * multi-source; IsSupportedFileExtension lets callers check a path before opening it.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface IElevationSourceFactory
    {
        IEnumerable<GeoFileFormat> SupportedFormats { get; }

        ISpatialReferenceFactory SpatialReferenceFactory { get; }

        bool IsSupportedFileExtension(string filepath);

        IElevationSource CreateElevationSourceFromFile(string filepath);

        IElevationMultiSource CreateMultiSourceFromFiles(IEnumerable<string> fileset);
    }
}
