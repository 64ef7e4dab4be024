using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	/// <summary>
	/// Listens on a named pipe of this machine and keeps one connection per client. Messages of
	/// type T go both ways; PushMessage sends to every connected client.
	/// </summary>
	public class NamedPipeServer<T> where T : class
	{
		private readonly string _pipeName;
		private readonly List<NamedPipeConnection<T, T>> _connections = new List<NamedPipeConnection<T, T>>();
		private volatile bool _shouldKeepRunning;
		private NamedPipeServerStream _listening;

		public event ConnectionEventHandler<T, T> ClientConnected;
		public event ConnectionEventHandler<T, T> ClientDisconnected;
		public event ConnectionMessageEventHandler<T, T> ClientMessage;
		public event PipeExceptionEventHandler Error;

		public NamedPipeServer(string pipeName)
		{
			_pipeName = pipeName;
		}

		/// <summary>
		/// Starts accepting clients on a background thread.
		/// </summary>
		public void Start()
		{
			_shouldKeepRunning = true;
			var worker = new Worker();
			worker.Error += OnError;
			worker.DoWork(() => { while (_shouldKeepRunning) WaitForConnection(); });
		}

		public void PushMessage(T message)
		{
			lock (_connections)
			{
				foreach (var connection in _connections)
					connection.PushMessage(message);
			}
		}

		/// <summary>
		/// Closes every connection and stops listening.
		/// </summary>
		public void Stop()
		{
			lock (_connections)
			{
				_shouldKeepRunning = false;
				// Disposing the stream that waits for a client ends that wait.
				if (_listening != null) _listening.Dispose();
				foreach (var connection in _connections.ToArray())
					connection.Close();
			}
		}

		private void WaitForConnection()
		{
			NamedPipeServerStream stream;
			lock (_connections)
			{
				if (!_shouldKeepRunning) return;
				stream = _listening = new NamedPipeServerStream(_pipeName, PipeDirection.InOut, NamedPipeServerStream.MaxAllowedServerInstances,
					PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
			}
			try { stream.WaitForConnection(); }
			catch (Exception) { if (!_shouldKeepRunning) return; throw; }
			// Tell the client that it has been accepted (see NamedPipeClient); one that has gone is dropped.
			try
			{
				stream.WriteByte(1);
				stream.Flush();
			}
			catch (IOException)
			{
				stream.Dispose();
				return;
			}

			var connection = new NamedPipeConnection<T, T>(stream);
			connection.ReceiveMessage += (c, message) => { var evt = ClientMessage; if (evt != null) evt(c, message); };
			connection.Disconnected += OnClientDisconnected;
			connection.Error += (c, exception) => OnError(exception);
			lock (_connections)
			{
				_listening = null;
				if (!_shouldKeepRunning)
				{
					stream.Dispose();
					return;
				}
				_connections.Add(connection);
			}

			var connected = ClientConnected;
			if (connected != null) connected(connection);
			connection.Open();
		}

		private void OnClientDisconnected(NamedPipeConnection<T, T> connection)
		{
			lock (_connections) _connections.Remove(connection);
			var evt = ClientDisconnected;
			if (evt != null) evt(connection);
		}

		private void OnError(Exception exception)
		{
			var evt = Error;
			if (evt != null) evt(exception);
		}
	}
}
