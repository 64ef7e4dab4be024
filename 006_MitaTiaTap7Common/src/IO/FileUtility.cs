using System;
using System.IO;

using NLog;

namespace MitaTia.Tap7.Common.IO
{
  /// <summary>
  /// Provides operations related to files.
  /// </summary>
  public sealed class FileUtility
  {
    /// <summary>
    /// Checks only that the path syntax names a file (the file need not exist): FileInfo must
    /// accept it and the name part must be non-empty with no invalid characters. Failures are
    /// logged at Info level and return false.
    /// </summary>
    public static bool IsValidFilename( string filename )
    {
      bool isValid = false;

      try
      {
        var fi = new FileInfo( filename );
        isValid = fi.Name.Length > 0 && fi.Name.IndexOfAny( Path.GetInvalidFileNameChars() ) < 0;
      }
      catch ( Exception e )
      {
        var logger = NLog.LogManager.GetCurrentClassLogger();
        logger.Info("FileUtility.IsValidFilename: filename " + filename, e);
      }

      return isValid;
    }

    /// <summary>
    /// Returns the full path of a file in <paramref name="dir"/> that does not exist yet:
    /// base.ext when that is free, else base_1.ext, base_2.ext, ... (the first free one).
    /// </summary>
    /// <param name="dir">folder of the file</param>
    /// <param name="baseName">file name without extension</param>
    /// <param name="ext">extension, with or without the leading '.'</param>
    public static string GetNextSafeNameForFile( string dir, string baseName, string ext )
    {
      ext = ext.TrimStart( '.' );
      var path = Path.Combine( dir, baseName + "." + ext );
      for (int n = 1; File.Exists( path ); n++)
        path = Path.Combine( dir, string.Format( "{0}_{1}.{2}", baseName, n, ext ) );
      return path;
    }
  }  // FileUtility
}  // MitaTia.Tap7.Common.IO
