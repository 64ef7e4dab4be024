using System.Runtime.CompilerServices;

namespace MitaTia.Tap7.Common.Math
{
  /// <summary>
  /// Namespace level documentation is stored in this file.
  /// </summary>
  internal class NamespaceDoc
  {
  }
}
