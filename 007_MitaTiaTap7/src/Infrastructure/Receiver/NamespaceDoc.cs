/*
 * Declares an empty internal class with no members or behavior.
 */
namespace MitaTia.Tap7.Infrastructure.Receiver
{
    internal class NamespaceDoc
    {
    }
}
