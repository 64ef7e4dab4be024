/*
 * Declares an exception for the RoundedObstacle model; any handler that catches
 * PropagationModelException also catches this one.
 */
using System;

namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    public class RoPropagationModelException: PropagationModelException
    {
        public RoPropagationModelException() { }

        public RoPropagationModelException(string message) : base(message) { }

        /// <summary>
        /// Passes inner to the base, so the underlying failure stays attached as the cause.
        /// </summary>
        public RoPropagationModelException(string message, Exception inner) : base(message, inner) { }
    }
}
