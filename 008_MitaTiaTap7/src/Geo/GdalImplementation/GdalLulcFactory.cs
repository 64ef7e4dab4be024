/*
 * Creates land-use/land-cover sources from GeoTIFF files and resolves which encoding decodes their
 * class values. A static table, built once, maps each encoding's SchemeName to a shared encoding
 * instance. An encoding can be chosen either by scheme name or by a file-name prefix that is
 * turned into a scheme name. Single-file creation throws if the file is missing and returns null
 * if the source cannot open it. Multi-file creation skips missing or unreadable files and collects
 * the rest into one multi-source, using a single encoding for all of them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalLulcFactory : ILulcFactory
    {
        #region Constructors/Destructors
        public GdalLulcFactory(ISpatialReferenceFactory spatialReferenceFactory
                             , ILulcEncoding defaultEncoding)
        {
            this.SpatialReferenceFactory = spatialReferenceFactory;
            this.DefaultEncoding = defaultEncoding;
        }

        #endregion // CONSTRUCTORS

        #region PUBLIC MEMBERS
        public ILulcEncoding DefaultEncoding { get; }

        public IEnumerable<GeoFileFormat> SupportedFormats => _supportedFormats;

        public ISpatialReferenceFactory SpatialReferenceFactory { get; }

        public ILulcEncoding GetEncodingFromSchemeName(string schemeName) 
        {
            // Null, empty or whitespace names are rejected outright, before any lookup.
            if (string.IsNullOrWhiteSpace(schemeName))  throw new ArgumentException("Empty or null LULC encoding scheme");

            ILulcEncoding encoding;
            // The dictionary uses the default ordinal, case-sensitive comparer, so an unknown name
            // or wrong casing is logged and returns null from the failed TryGetValue.
            if (!_schemeNameToEncodingMap.TryGetValue(schemeName, out encoding))
            {
                LogManager.GetCurrentClassLogger().Error("Unknown LULC scheme '{0}'", schemeName);
            }

            return encoding;
        }
        
        public ILulcEncoding GetEncodingFromFileName(string filename)
        {
            // The extension check comes first and throws on a null filename, so a non-GeoTIFF name
            // returns null before any prefix test.
            if (!this.IsSupportedFileExtension(filename))
                return null;

            // Only the name part is tested, so "C:\data\nlcd_2011.tif" becomes "nlcd_2011.tif" and
            // resolves through the "NLCD" scheme.
            var fileOnly = System.IO.Path.GetFileName(filename); // strip out any path information
            // A path ending in a directory separator gives an empty name here.
            if (string.IsNullOrWhiteSpace(fileOnly)) return null;

            // The prefix match ignores case, so "NLCD_x.tif" and "nlcd_x.tif" pick the same
            // scheme.
            if (fileOnly.StartsWith("nlcd", StringComparison.OrdinalIgnoreCase))
            {
                return this.GetEncodingFromSchemeName("NLCD");
            }
            else if (fileOnly.StartsWith("mcd", StringComparison.OrdinalIgnoreCase))
            {
                return this.GetEncodingFromSchemeName("MODIS");
            }

            return null; // decoding not supported
        }

        public bool IsSupportedFileExtension(string filepath)
        {
            filepath.ThrowIfNull();
            var fmt = SupportedFormats.FirstOrDefault(fmt0 => fmt0.HasKnownExtension(filepath));
            var isSupported = (null != fmt);
            return isSupported;
        }

        public ILulcSource CreateSourceFromFile(string filepath, ILulcEncoding encoding)
        {
            filepath.ThrowIfNull();
            encoding.ThrowIfNull();
            if (!System.IO.File.Exists(filepath))
            {
                LogManager.GetCurrentClassLogger().Error("GdalLulcFactory.CreateSourceFromFile - file does not exist: |{0}|", filepath);
                throw new System.IO.FileNotFoundException("GdalLulcFactory.CreateSourceFromFile - file does not exist", filepath);
            }

            var src = new GdalLulcSource();
            // Unlike the elevation factory, this method does not check the extension, so any
            // existing file is handed to the source to open.
            if (!src.Create(filepath, encoding, this.SpatialReferenceFactory))
            {
                src = null;
            }

            return src;
        }

        public ILulcMultiSource CreateMultiSourceFromFiles(IEnumerable<string> fileset, ILulcEncoding encoding)
        {
            fileset.ThrowIfNull();
            var elvSources = new List<ILulcSource>();
            // Each path reuses the same encoding, and only FileNotFoundException is absorbed;
            // other failures propagate.
            foreach (var filepath in fileset)
            {
                try
                {
                    var elvSource = CreateSourceFromFile(filepath, encoding);
                    if (null != elvSource)
                        elvSources.Add(elvSource);
                }
                catch (System.IO.FileNotFoundException)
                {
                }
            }

            var src = new LulcMultiSource();
            src.Add(elvSources);
            return src;
        }

        #endregion // PUBLIC MEMBERS

        #region Non-public Members

        /// <summary>
        /// Static, so all factory instances share one encoding instance per scheme.
        /// </summary>
        static readonly Dictionary<string, ILulcEncoding> _schemeNameToEncodingMap;

        static readonly List<GeoFileFormat> _supportedFormats;

        /// <summary>
        /// The static constructor runs once, before the first use of the type, so both tables are
        /// filled before any instance method can read them.
        /// </summary>
        static GdalLulcFactory()
        {
            var nlcd = new NlcdLulcEncoding();
            var mcd = new ModisLulcEncoding();
            _schemeNameToEncodingMap = new Dictionary<string, ILulcEncoding>()
            {
                [nlcd.SchemeName] = nlcd,
                [mcd.SchemeName] = mcd
            };

            var lst = new List<GeoFileFormat>();
            lst.Add(new GeoFileFormat("GeoTIFF File Format", "GTiff", new string[] { "TIF" }));
            _supportedFormats = lst;
        }

        #endregion

    }
}
