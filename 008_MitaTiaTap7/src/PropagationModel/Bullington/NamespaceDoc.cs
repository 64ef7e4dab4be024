/*
 * Declares an empty internal class in the Bullington namespace.
 */
namespace MitaTia.Tap7.PropagationModel.Bullington
{
    internal class NamespaceDoc
    {
    }
}
