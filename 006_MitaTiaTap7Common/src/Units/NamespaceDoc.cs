/*
 * An empty internal class in this namespace, with no members.
 */
using System.Runtime.CompilerServices;

namespace MitaTia.Tap7.Common.Units
{
    internal class NamespaceDoc
    { }
}
