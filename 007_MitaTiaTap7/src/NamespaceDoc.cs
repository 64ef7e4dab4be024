/*
 * Empty class in the root namespace, with no members or behavior.
 */
namespace MitaTia.Tap7
{
    class NamespaceDoc
    {
    }
}
