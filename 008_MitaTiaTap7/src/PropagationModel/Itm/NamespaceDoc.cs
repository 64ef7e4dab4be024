/*
 * Declares an empty internal class with no members and no behavior.
 */
namespace MitaTia.Tap7.PropagationModel.Itm
{
    internal class NamespaceDoc
    {
    }
}
