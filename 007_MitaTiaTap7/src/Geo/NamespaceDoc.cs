/*
 * Exposes this assembly's internal types and members to the unit test assembly named below.
 */
using System.Runtime.CompilerServices;

// unit test assembly
[assembly: InternalsVisibleTo("MitaTia.Tap7.Core.Tests.Unit")]	

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Has no members, fields or behaviour.
    /// </summary>
    internal class NamespaceDoc
    {
    }
}
