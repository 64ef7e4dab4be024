using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace MitaTia.Tap7.PropagationModel.HataDavidson
{
  /// <summary>
  /// Provides a prediction model based on the Hata/Davidson model for service coverage prediction.
  /// </summary>
  [ExcludeFromCodeCoverage]
  [CompilationRelaxations(CompilationRelaxations.NoStringInterning)]
  class NamespaceDoc
  { }
}
