/*
 * Declares an empty internal class with no members or behavior.
 */
namespace MitaTia.Tap7.Infrastructure
{
    internal class NamespaceDoc
    {
    }
}
