/*
 * Creates GDAL-backed vector sources for files whose extension matches a fixed list of formats.
 * The constructor stores the spatial reference factory and fills SupportedFormats. CreateSource
 * then checks that the file exists, checks its extension against that list, and hands the path and
 * factory to a new GdalVectorSource.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NLog;
using OSGeo.OGR;
using MitaTia.Tap7.Geo.GdalImplementation;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.Vector
{
    internal class GdalVectorSourceFactory : IVectorSourceFactory
    {
        public GdalVectorSourceFactory(GdalSpatialReferenceFactory srsFactory)
        {
            // initialize supported format list
            srsFactory.ThrowIfNull();
            SpatialReferenceFactory = srsFactory;
            // Must run in the constructor, because IsSupportedFileExtension enumerates
            // SupportedFormats and FirstOrDefault throws on a null sequence.
            BuildSupportedFormatList();
        }

        public bool IsSupportedFileExtension(string filepath)
        {
            filepath.ThrowIfNull();

            // Takes the first format that claims the path; only null is tested, so overlapping
            // extensions would not change the answer.
            var format = SupportedFormats.FirstOrDefault(fmt => fmt.HasKnownExtension(filepath));
            var isSupported = (format != null);

            return isSupported;
        }

        public IEnumerable<GeoFileFormat> SupportedFormats { get; private set; }
        public ISpatialReferenceFactory SpatialReferenceFactory { get; private set; }

        /// <summary>
        /// Callers see three outcomes. A missing file is logged and throws FileNotFoundException,
        /// an unsupported extension or a failed Create returns null, and otherwise the created
        /// source is returned.
        /// </summary>
        public IVectorSource CreateSource(string path)
        {
            path.ThrowIfNull();
            if(!File.Exists(path)) {
                LogManager.GetCurrentClassLogger().Error("GdalVectorSourceFactory.CreateSource - file does not exist: |{0}|", path);
                throw new FileNotFoundException("GdalVectorSourceFactory.CreateSource - file does not exist", path);
            }

            if(!IsSupportedFileExtension(path)) {
                LogManager.GetCurrentClassLogger().Error("File type not supported: {0}", path);
                return null;
            }

            var source = new GdalVectorSource();
            return source.Create(path, SpatialReferenceFactory) ? source : null;
        }

        private void BuildSupportedFormatList()
        {
            var formats = new List<GeoFileFormat>();
            formats.Add(new GeoFileFormat("Comma-Separated Value", "CSV", new[] { "CSV" }));
            formats.Add(new GeoFileFormat("Excel Xlsx", "Excel", new[] { "XLSX" }));
            formats.Add(new GeoFileFormat("ESRI Shapefile", "SHP", new[] { "SHP" }));
            // GeoJSON lists two extensions, so a path ending in either one can select it.
            formats.Add(new GeoFileFormat("GeoJSON", "GeoJSON", new[] { "GEOJSON", "JSON" }));
            formats.Add(new GeoFileFormat("Keyhole Markup Language", "KML", new[] { "KML" }));
            formats.Add(new GeoFileFormat("Open Document Spreadsheet", "ODS", new[] {"ODS"})); // OpenOffice
            SupportedFormats = formats;
        }

    }
}
