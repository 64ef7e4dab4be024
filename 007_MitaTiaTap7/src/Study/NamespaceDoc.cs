/*
 * Empty class in the Study namespace, with no members or behavior.
 */
namespace MitaTia.Tap7.Study
{
    class NamespaceDoc
    {
    }
}
