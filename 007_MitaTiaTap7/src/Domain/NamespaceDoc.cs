namespace MitaTia.Tap7.Domain {
    /// <summary>
    /// Holds the namespace summary for generated documentation; it has no runtime role.
    /// </summary>
    class NamespaceDoc {
        /// <summary>
        /// Classes that manage Mobile and Fixed facility business objects and other application data.
        /// </summary>
        public NamespaceDoc() { }
    }
} 
