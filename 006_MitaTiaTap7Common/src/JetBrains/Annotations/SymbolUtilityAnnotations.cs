using System;

namespace JetBrains.Annotations {
    /// <summary>
    /// Values are powers of two so they can be combined with bitwise OR.
    /// </summary>
    [Flags]
    public enum ImplicitUseKindFlags {
        /// <summary>
        /// Combines three flags into 7; InstantiatedNoFixedConstructorSignature is left out.
        /// </summary>
        Default = Access | Assign | InstantiatedWithFixedConstructorSignature,

        /// Only entity marked with attribute considered used.
        Access = 1,

        /// Indicates implicit assignment to a member.
        Assign = 2,

        /// Indicates implicit instantiation of a type with fixed constructor signature.
        /// That means any unused constructor parameters won't be reported as such.
        InstantiatedWithFixedConstructorSignature = 4,

        /// Indicates implicit instantiation of a type.
        InstantiatedNoFixedConstructorSignature = 8
    }

    [Flags]
    public enum ImplicitUseTargetFlags {
        /// <summary>
        /// Defined from Itself so it stays 1 if Itself is renumbered.
        /// </summary>
        Default = Itself,
        Itself = 1,

        /// Members of entity marked with attribute are considered used.
        Members = 2,

        /// Entity marked with attribute and all its members considered used.
        WithMembers = Itself | Members
    }
}
