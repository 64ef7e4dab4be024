using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace MitaTia.Tap7.Geo
{
  /// <summary>
  /// Provides the top-level methods and properties related to geographic support for tap7.
  /// </summary>
  [ExcludeFromCodeCoverage]
  [CompilationRelaxations(CompilationRelaxations.NoStringInterning)]
  class NamespaceDoc { }
}
