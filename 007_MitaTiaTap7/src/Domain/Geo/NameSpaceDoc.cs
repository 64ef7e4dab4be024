/*
 * Declares an empty internal class in the Geo namespace, tagged CompilerGenerated.
 */
using System.Runtime.CompilerServices;

#region NameSpaceDoc

namespace MitaTia.Tap7.Domain.Geo
{
    [CompilerGenerated]
    class NamespaceDoc
    {
    }
}
#endregion
