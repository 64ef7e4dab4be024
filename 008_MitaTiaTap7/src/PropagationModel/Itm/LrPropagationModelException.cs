/*
 * Exception raised under the Itm propagation model; catching PropagationModelException also
 * catches it, since it derives from that type.
 */
using System;

namespace MitaTia.Tap7.PropagationModel.Itm {
    public class LrPropagationModelException : PropagationModelException {
        public LrPropagationModelException() { }
        public LrPropagationModelException(string message) : base(message) { }
        /// <summary>
        /// Passes inner to the base constructor so the underlying cause stays attached.
        /// </summary>
        public LrPropagationModelException(string message, Exception inner) : base(message, inner) { }
    }
}
