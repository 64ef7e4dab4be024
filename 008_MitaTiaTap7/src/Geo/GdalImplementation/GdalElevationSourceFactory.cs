/*
 * Creates elevation sources from files on disk through GDAL-backed readers, recognising usable
 * files by extension against a format table that the constructor builds. A single-file request
 * throws if the file is missing, and returns null if the extension is unsupported or the reader
 * fails to open the file. The multi-file request runs each path through that same single-file
 * route. It drops every path that is missing, unsupported or unreadable, and wraps the rest in one
 * combined source, so a bad file never aborts the batch.
 */
using System.Collections.Generic;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalElevationSourceFactory : IElevationSourceFactory
    {
        #region Constructors/Destructors

        public GdalElevationSourceFactory(ISpatialReferenceFactory spatialReferenceFactory)
        {
            SpatialReferenceFactory = spatialReferenceFactory;
            // The format table must exist before any extension check, because
            // IsSupportedFileExtension enumerates SupportedFormats.
            BuildSupportedFormatList();
        }

        #endregion

        #region Public Properties

        public ISpatialReferenceFactory SpatialReferenceFactory { get; private set; }

        public IEnumerable<GeoFileFormat> SupportedFormats { get; private set; }

        #endregion

        #region Public Methods

        public bool IsSupportedFileExtension(string filepath)
        {
            filepath.ThrowIfNull();
            // One format claiming the extension is enough, and which format matched is not kept.
            var fmt = SupportedFormats.FirstOrDefault(fmt0 => fmt0.HasKnownExtension(filepath));
            var isSupported = (null != fmt);
            return isSupported;
        }

        public IElevationSource CreateElevationSourceFromFile(string filepath)
        {
            filepath.ThrowIfNull();
            // Existence is tested before the extension, so a missing file throws even when its
            // extension would have been rejected.
            if (!System.IO.File.Exists(filepath))
            {
                LogManager.GetCurrentClassLogger().Error("GdalElevationSourceFactory.CreateElevationSourceFromFile - file does not exist: |{0}|", filepath);
                throw new System.IO.FileNotFoundException("ElevationSourceFactory.CreateElevationSourceFromFile - file does not exist", filepath);
            }

            // An unsupported extension is logged and yields null rather than an exception, which
            // lets the multi-file loop skip it quietly.
            if (!IsSupportedFileExtension(filepath))
            {
                LogManager.GetCurrentClassLogger().Error("File type not supported: {0}", filepath);
                return null;
            }

            var src = new GdalElevationSource();
            // The source opens the file itself, and a false result means the file could not be
            // used, so the caller gets null instead of a half-built source.
            if (!src.Create(filepath, SpatialReferenceFactory))
            {
                src = null;
            }

            return src;
        }

        public IElevationMultiSource CreateMultiSourceFromFiles(IEnumerable<string> fileset)
        {
            fileset.ThrowIfNull();
            var elvSources = new List<IElevationSource>();
            foreach (var filepath in fileset)
            {
                // Only FileNotFoundException is swallowed here; any other exception from creating
                // a source still propagates and ends the whole call.
                try
                {
                    var elvSource = CreateElevationSourceFromFile(filepath);
                    if (null != elvSource)
                        elvSources.Add(elvSource);
                }
                catch (System.IO.FileNotFoundException)
                {
                }
            }

            // An empty or fully rejected fileset still produces a multi-source, initialised with
            // an empty list.
            var src = new ElevationMultiSource();
            src.Initialize(elvSources);
            return src;
        }

        #endregion

        #region Non-public Members

        private void BuildSupportedFormatList()
        {
            var lst = new List<GeoFileFormat>();
            // Each entry gives a description, a short format code and its extensions, written
            // without a leading dot.
            lst.Add(new GeoFileFormat("ESRI .hdr Labelled", "GridFloat", new string[] { "FLT", "BIL" }));
            lst.Add(new GeoFileFormat("GeoTIFF File Format", "GTiff", new string[] { "TIF" }));
            lst.Add(new GeoFileFormat("Erdas Imagine Raw", "EIR", new string[] { "IMG" }));
            lst.Add(new GeoFileFormat("Military Elevation Data", "DTED", new string[] { "DT0", "DT1", "DT2" }));
            lst.Add(new GeoFileFormat("SRTM HGT Format", "SRTMHGT", new string[] { "HGT" }));
            SupportedFormats = lst;
        }

        #endregion

    }
}
