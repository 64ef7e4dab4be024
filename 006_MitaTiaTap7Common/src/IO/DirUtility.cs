using System;
using System.IO;

using NLog;

namespace MitaTia.Tap7.Common.IO
{
  /// <summary>
  /// Provides operations related to directories.
  /// </summary>
  public sealed class DirUtility
  {
    /// <summary>
    /// Only checks that DirectoryInfo accepts the path syntax; the directory need not exist.
    /// Failures are logged at Info level and return false.
    /// </summary>
    public static bool IsValidDirname( string dirname )
    {
      bool isValid = false;

      try
      {
        var di = new DirectoryInfo( dirname );
        isValid = true;
      }
      catch ( Exception e )
      {
        var logger = NLog.LogManager.GetCurrentClassLogger();
        logger.Info("DirUtility.IsValidDirname: dirname " + dirname, e);
      }

      return isValid;
    }

    /// <summary>
    /// Defaults to true, so a path that cannot be inspected is reported as read-only.
    /// </summary>
    public static bool IsDirReadonly( string dirname )
    {
      bool isReadonly = true;

      try
      {
        var di = new DirectoryInfo( dirname );
        // For a missing directory, Attributes is -1 with all flags set, which also reads as
        // read-only.
        isReadonly = di.Attributes.HasFlag( FileAttributes.ReadOnly );
      }
      catch ( Exception e )
      {
        var logger = NLog.LogManager.GetCurrentClassLogger();
        logger.Info("DirUtility.IsDirReadonly: filename " + dirname, e);
      }

      return isReadonly;
    }
    
    /// <summary>
    /// Searches for a directory that is a sibling of directores up in 
    /// the directory tree.  It starts in the directory specified by
    /// <paramref name="dirToStart"/>.  If a sibling directory
    /// specified by <paramref name="folderName"/> is 
    /// found, the <see cref="Uri"/> directory is returned.  Otherwise 
    /// null is returned.
    /// 
    /// Example usage: If the application is writing log files in 
    /// \Foo\logs\blah.log, and the deploy directory and the app
    /// directory and the repository directory are both siblings of Foo,
    /// this method can be called when the project is started from
    /// the debugger to locate the deploy directory to get the
    /// log4net configuration file.
    /// </summary>
    /// <param name="dirToStart">directory to start searching in</param>
    /// <param name="folderName">name of the directory to find</param>
    /// <returns>absolute file URI of the directory or null</returns>
    public static Uri FindSiblingUpFolderTree( string dirToStart, string folderName )
    {
      // Walks from dirToStart up to the root, testing dirToStart/folderName at each level. Returns
      // null when it reaches the root or the start is null or empty.
      string testDir = dirToStart;

      while (!string.IsNullOrEmpty(testDir))
      {
        var testPath = Path.Combine(testDir, folderName);
        if (Directory.Exists(testPath))
          return new Uri(testPath, UriKind.Absolute);

        // Go up the directory tree, search from the parent
        testDir = Path.GetDirectoryName(testDir);
      }

      return null;
    }


    /// <summary>
    /// Searches for a directory that is a sibling of directories up 
    /// the directory tree starting from the current working directory 
    /// absolute path.
    /// </summary>
    /// <param name="folderName">directory name to find</param>
    /// <returns>the absolute <see cref="Uri"/> path to the directory or 
    /// null if the directory could not be found.</returns>
    public static Uri FindSiblingUpFolderTreeFromCwd(string folderName)
    {
      // Result depends on the process working directory, which can differ from the executable
      // folder.
      string curDirectory = System.IO.Directory.GetCurrentDirectory();
      return FindSiblingUpFolderTree(curDirectory, folderName);
    }

  }  // DirUtility
}  // MitaTia.Tap7.Common.IO
