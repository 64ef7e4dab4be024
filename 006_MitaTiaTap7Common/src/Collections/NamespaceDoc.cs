/*
 * Empty internal class with no members in the collections namespace.
 */
namespace MitaTia.Tap7.Common.Collections {
    internal class NamespaceDoc {
    }
}
