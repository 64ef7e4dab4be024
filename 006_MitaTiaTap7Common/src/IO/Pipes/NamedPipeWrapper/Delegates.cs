/*
 * Event delegate signatures for the named-pipe wrapper: connection-scoped handlers receive the
 * NamedPipeConnection, while pipe-level handlers receive only the Exception.
 */
using System;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	public delegate void ConnectionEventHandler<TRead, TWrite>(NamedPipeConnection<TRead, TWrite> connection)
		where TRead : class
		where TWrite : class;

	/// <summary>
	/// Internal worker outcome callbacks, which code outside this assembly cannot use.
	/// </summary>
	internal delegate void WorkerExceptionEventHandler(Exception exception);
	internal delegate void WorkerSucceededEventHandler();

	public delegate void PipeExceptionEventHandler(Exception exception);

	public delegate void ConnectionExceptionEventHandler<TRead, TWrite>(NamedPipeConnection<TRead, TWrite> connection, Exception exception)
		where TRead : class
		where TWrite : class;
}
