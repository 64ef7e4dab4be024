/*
 * Declares an empty internal class in the target study namespace.
 */
namespace MitaTia.Tap7.Study.Target {

	internal class NamespaceDoc {
	}
}
