using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Common.IO
{
  /// <summary>
  /// Container for named/described tuples containing file formats and their extensions 
  /// that the Seeker products work with.
  /// </summary>
  public class FileFormatTuple
  {
    /// <summary>
    /// The extensions are copied into a read-only array, so later changes to the source sequence
    /// are not seen. A null sequence throws.
    /// </summary>
    public FileFormatTuple(string longName, string shortName, IEnumerable<string> fileExtensions )
    {
      LongName = longName;
      ShortName = shortName;
      FileExtensions = Array.AsReadOnly(fileExtensions.ToArray());
    }

    /// <summary>
    /// Formal name of the file format.
    /// </summary>
    public String LongName
    { get; private set; }

    /// <summary>
    /// Shortened common name of the file format, e.g. ".NCF File"
    /// </summary>
    public String ShortName
    { get; private set; }

    /// <summary>
    /// File extensions treated by the file format, e.g. ".PLN", ".H", ".DH"
    /// </summary>
    public IEnumerable<String> FileExtensions
    { get; private set; }

    /// <summary>
    /// Returns whether the file extension can be handled by the file format.
    /// </summary>
    /// <returns>true if the extension of <paramref name="filepath"/> is handled by the file format</returns>
    public bool HasExtension(string filepath)
    {
      // Null throws; an empty path or one with no extension returns false.
      filepath.ThrowIfNull();

      bool hasExt = false;

      var ext = System.IO.Path.GetExtension(filepath);
      if (!String.IsNullOrEmpty(ext))
      {
        // GetExtension includes the leading dot, while stored extensions have none, e.g. "PLN".
        ext = ext.Substring(1); // remove '.'
        var tupleFmt = this.FileExtensions.FirstOrDefault(s => String.Equals(s, ext, StringComparison.OrdinalIgnoreCase));
        // A whitespace-only stored extension never counts as a match.
        hasExt = (!String.IsNullOrWhiteSpace(tupleFmt));
      }

      return hasExt;
    }

    /// <summary>
    /// Generates a string that lists the file filter formats in the form:
    /// "*.PLN, *DH, *.DH20..."
    /// </summary>
    /// <param name="separator">string to put between the file extensions</param>
    /// <returns>string with the file extension filters</returns>
    public string GetFileExtensionsFilter(string separator)
    {
      if (separator == null)
        separator = string.Empty;

      var sep = string.Empty;
      var sb = new StringBuilder();

      foreach (var t in this.FileExtensions)
      {
        // sep starts empty so no separator comes before the first item.
        sb.AppendFormat("{0}*.{1}", sep, t);
        sep = separator;
      }

      return sb.ToString();
    }

    /// <summary>
    /// Joins each format's filter with the same separator used inside it. Formats {PLN} and {H, DH}
    /// with ";" give "*.PLN;*.H;*.DH". A format with no extensions still adds a separator.
    /// </summary>
    public static string ConsolidateFileExtensionsFilter(IEnumerable<FileFormatTuple> formats, string separator)
    {
      if (separator == null)
        separator = string.Empty;

      var sep = string.Empty;
      var sb = new StringBuilder();

      foreach (var f in formats)
      {
        var s = f.GetFileExtensionsFilter(separator);
        sb.AppendFormat("{0}{1}", sep, s);
        sep = separator;
      }

      return sb.ToString();
    }
  }  // FileFormatTuple
}  // MitaTia.Tap7.Common.IO
