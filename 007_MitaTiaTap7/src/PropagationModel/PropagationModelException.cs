using System;
using MitaTia.Tap7.Common;

namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// Base of the errors a propagation model raises; ErrorResult carries the result filled in
    /// before the failure, when there is one.
    /// </summary>
    public class PropagationModelException : Tap7Exception
    {
        public PropagationModelException()
        {
        }

        public PropagationModelException(string message)
            : base(message)
        {
        }

        public PropagationModelException(string message, Exception inner)
            : base(message, inner)
        {
        }

        public IPropagationModelResult ErrorResult { get; set; }
    }
}
