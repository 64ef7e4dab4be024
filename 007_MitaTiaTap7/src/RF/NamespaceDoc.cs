using System.Runtime.CompilerServices;

namespace MitaTia.Tap7.RF
{
    // ReSharper disable once InconsistentNaming
    [CompilerGenerated]
    class NamespaceDoc
    {
    }
}
