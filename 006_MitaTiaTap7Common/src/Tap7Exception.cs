/*
 * An exception type that adds nothing beyond Exception's three standard constructors.
 */
using System;

namespace MitaTia.Tap7.Common
{
	public class Tap7Exception : Exception
	{
		public Tap7Exception()
		{
		}

		public Tap7Exception(String message)
			: base(message)
		{
		}

		/// <summary>
		/// Wraps the causing exception, which is exposed as InnerException.
		/// </summary>
		public Tap7Exception(String message, Exception inner)
			: base(message, inner)
		{
		}
	}
}
