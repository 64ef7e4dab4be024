/*
 * Declares an empty internal class in the radial study namespace.
 */
namespace MitaTia.Tap7.Study.Radial {

	internal class NamespaceDoc {
	}
}
