/*
 * Declares an empty class with no members in this namespace.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle {
    using System.Runtime.CompilerServices;

    [CompilerGenerated]
    class NamespaceDoc
    {}
}
