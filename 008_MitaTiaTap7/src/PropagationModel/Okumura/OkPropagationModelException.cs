/*
 * An exception subtype of PropagationModelException whose constructors forward the message and
 * inner exception to the base.
 */
using System;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    public class OkPropagationModelException : PropagationModelException
    {
		/// <summary>
		/// Relies on the base class's parameterless constructor.
		/// </summary>
		public OkPropagationModelException(){}
        public OkPropagationModelException(string message) : base(message) {}
        public OkPropagationModelException(string message, Exception inner) : base(message, inner) {}
    }
}
