using System;
using System.Collections.Generic;
using System.IO;

namespace MitaTia.Tap7.Common.IO
{
  /// <summary>
  /// Windows-style INI file: [Section] headers followed by key=value lines. Section names and
  /// keys are case-insensitive; keys and values are trimmed. A line without '=' (a comment, or
  /// text before the first section) is kept as a key with a null value, so that Write puts it
  /// back as it was. Blank lines are dropped.
  /// </summary>
  public class IniFile
  {
    private readonly Dictionary<string, IDictionary<string, string>> _sections =
      new Dictionary<string, IDictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Names of the sections in file order; the unnamed section ("") holds lines before the first header.
    /// </summary>
    public IEnumerable<string> SectionNames
    {
      get { return _sections.Keys; }
    }

    /// <summary>
    /// Adds the sections and keys of <paramref name="path"/>; a repeated key keeps its last value.
    /// </summary>
    public void Read( string path )
    {
      IDictionary<string, string> section = null;
      foreach (var raw in File.ReadAllLines( path ))
      {
        var line = raw.Trim();
        if (line.Length == 0)
          continue;

        if (line.StartsWith( "[" ) && line.EndsWith( "]" ))
        {
          var name = line.Substring( 1, line.Length - 2 ).Trim();
          section = _sections.ContainsKey( name ) ? _sections[name] : AddSection( name );
          continue;
        }

        if (section == null)
          section = AddSection( string.Empty );

        int eq = line.IndexOf( '=' );
        if (eq < 0 || line.StartsWith( ";" ))
          section[line] = null;
        else
          section[line.Substring( 0, eq ).Trim()] = line.Substring( eq + 1 ).Trim();
      }
    }

    /// <summary>
    /// The live dictionary of a section (changes show in Write); an empty, unattached dictionary
    /// for a section that is not in the file.
    /// </summary>
    public IDictionary<string, string> Section( string name )
    {
      IDictionary<string, string> section;
      return _sections.TryGetValue( name, out section ) ? section : new Dictionary<string, string>( StringComparer.OrdinalIgnoreCase );
    }

    /// <summary>
    /// Adds an empty section, or replaces an existing one with an empty one, and returns it.
    /// </summary>
    public IDictionary<string, string> AddSection( string name )
    {
      var section = new Dictionary<string, string>( StringComparer.OrdinalIgnoreCase );
      _sections[name] = section;
      return section;
    }

    public void Write( string path )
    {
      using (var writer = new StreamWriter( path ))
      {
        foreach (var section in _sections)
        {
          if (section.Key.Length > 0)
            writer.WriteLine( "[{0}]", section.Key );
          foreach (var kv in section.Value)
            writer.WriteLine( kv.Value == null ? kv.Key : kv.Key + "=" + kv.Value );
          writer.WriteLine();
        }
      }
    }
  }  // IniFile
}  // MitaTia.Tap7.Common.IO
