/*
 * Declares an empty internal class that has no members.
 */
namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal class NamespaceDoc
    {

    }
}
