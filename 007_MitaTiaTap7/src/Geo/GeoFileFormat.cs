using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Wrapper to easily provide a file filter for using with SaveFileDialog.
    /// </summary>
    public class GeoFileFormat
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="GeoFileFormat"/> class.
        /// </summary>
        /// <param name="longName">Name of the long.</param>
        /// <param name="shortName">Name of the short.</param>
        /// <param name="fileExtensions">The file extensions.</param>
        public GeoFileFormat(String longName, String shortName, IEnumerable<String> fileExtensions)
        {
            LongName = longName;
            ShortName = shortName;
            // The extensions are copied into a read-only array, so later changes to the caller's
            // sequence are not seen. A null sequence throws in ToArray.
            FileExtensions = Array.AsReadOnly(fileExtensions.ToArray());
        }

        /// <summary>
        /// Gets the long name of the file format.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public String LongName { get; private set; }

        /// <summary>
        /// Gets the short name of the file format.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public String ShortName { get; private set; }

        /// <summary>
        /// Gets the file extensions.
        /// </summary>
        /// <value>
        /// The file extensions.
        /// </value>
        public IEnumerable<String> FileExtensions { get; }

        /// <summary>
        /// Gets the file extensions for the current file format, as a suitable SaveFileDialog filter expression.
        /// </summary>
        /// <param name="separator">The separator string to be used between file formats.</param>
        public String GetFileExtensionsFilter(String separator)
        {
            // A null separator means the extensions are joined with nothing between them.
            if (separator == null) separator = String.Empty;

            var sep = String.Empty;
            var sb = new StringBuilder();

            foreach (var extension in FileExtensions)
            {
                // Example: {"tif","dem"} with ";" gives "*.tif;*.dem". An empty list gives an
                // empty string.
                sb.AppendFormat("{0}*.{1}", sep, extension);
                sep = separator;       // after the first one, add appropriate separator here
            }

            return sb.ToString();
        }

        /// <summary>
        /// Determines whether the specified file path (or file name) has any known extension for this GeoFileFormat object.
        /// </summary>
        /// <param name="filepath">The file path or file name.</param>
        /// <returns></returns>
        public Boolean HasKnownExtension(String filepath)
        {
            filepath.ThrowIfNull();
            
            Boolean hasKnownExtension = false;

            var ext = System.IO.Path.GetExtension(filepath);  // includes the dot (.txt)
            if (!String.IsNullOrEmpty(ext))
            {
                // Path.GetExtension keeps the leading dot, but the stored extensions are compared
                // without it.
                ext = ext.Substring(1);     // remove the dot

                // The match ignores case, so "DEM" matches "dem". A whitespace-only stored
                // extension never counts as known.
                var known = FileExtensions.FirstOrDefault(s => String.Equals(s, ext, StringComparison.OrdinalIgnoreCase));
                hasKnownExtension = (!String.IsNullOrWhiteSpace(known));
            }

            return hasKnownExtension;
        }

        /// <summary>
        /// Consolidates (merges) the specified list of GeoFileFormat objects into a SaveFileDialog filter expression.
        /// </summary>
        /// <param name="formats">A list of GeoFileFormat objects.</param>
        /// <param name="separator">The separator string to be used between file formats.</param>
        /// <returns>Single-string file format filter expression, for passing to a FileSaveDialog object pre-display.</returns>
        public static String ConsolidateFileExtensionsFilter(IEnumerable<GeoFileFormat> formats, String separator)
        {
            if (separator == null) separator = String.Empty;

            var sep = String.Empty;             // Notes: separator only applied after first extension.
            var sb = new StringBuilder();

            foreach (var format in formats)
            {
                // Each format adds its own joined list, and the same separator joins the formats.
                // Example: [tif] and [dem,hgt] with ";" give "*.tif;*.dem;*.hgt".
                var extensions = format.GetFileExtensionsFilter(separator);
                sb.AppendFormat("{0}{1}", sep, extensions);
                sep = separator;        // after the first one, add appropriate separator here

            }

            return sb.ToString();
        }

    }
}
