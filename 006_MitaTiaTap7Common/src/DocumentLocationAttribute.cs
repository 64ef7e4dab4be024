using System;

namespace MitaTia.Tap7.Common {
    /// <summary>
    /// Names the design document that describes the marked code, e.g. on a NamespaceDoc class.
    /// </summary>
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public sealed class DocumentLocationAttribute : Attribute {
        /// <summary>Path of the document, relative to the repository.</summary>
        public string DocumentLocation { get; set; }
        public string Description { get; set; }
    }
}
