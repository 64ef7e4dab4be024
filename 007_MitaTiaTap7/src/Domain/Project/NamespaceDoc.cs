/*
 * Declares an empty internal class in the Project namespace, with no members.
 */
namespace MitaTia.Tap7.Domain.Project
{
    class NamespaceDoc
    {
    }
}
