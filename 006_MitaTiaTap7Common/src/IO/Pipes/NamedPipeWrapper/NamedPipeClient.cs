using System;
using System.IO;
using System.IO.Pipes;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	/// <summary>
	/// Connects to a NamedPipeServer of the same pipe name on this machine. Start returns at once;
	/// Connected is raised when the server has accepted. Messages pushed before then are dropped.
	/// When the server goes away the client waits for it again (a restarted server is met with a
	/// new connection) until Stop is called.
	/// </summary>
	public class NamedPipeClient<T> where T : class
	{
		private const int HelloTimeout_ms = 2000;

		private readonly string _pipeName;
		private volatile NamedPipeConnection<T, T> _connection;
		private volatile bool _stopped;

		public event ConnectionEventHandler<T, T> Connected;
		public event ConnectionEventHandler<T, T> Disconnected;
		public event ConnectionMessageEventHandler<T, T> ServerMessage;
		public event PipeExceptionEventHandler Error;

		public NamedPipeClient(string pipeName)
		{
			_pipeName = pipeName;
		}

		public bool IsConnected { get { var c = _connection; return c != null && c.IsConnected; } }

		/// <summary>
		/// Connects on a background thread, waiting for the server until Stop is called.
		/// </summary>
		public void Start()
		{
			_stopped = false;
			Launch();
		}

		private void Launch()
		{
			var worker = new Worker();
			worker.Error += OnError;
			worker.DoWork(Connect);
		}

		public void PushMessage(T message)
		{
			var c = _connection;
			if (c != null) c.PushMessage(message);
		}

		public void Stop()
		{
			_stopped = true;
			var c = _connection;
			if (c != null) c.Close();
		}

		private void Connect()
		{
			NamedPipeClientStream stream = null;
			while (stream == null)
			{
				if (_stopped) return;
				stream = new NamedPipeClientStream(".", _pipeName, PipeDirection.InOut, PipeOptions.Asynchronous);
				try { stream.Connect(100); }
				catch (TimeoutException) { }
				if (!stream.IsConnected || !ReceivedHello(stream))
				{
					stream.Dispose();
					stream = null;
				}
			}

			var connection = new NamedPipeConnection<T, T>(stream);
			connection.ReceiveMessage += (c, message) => { var evt = ServerMessage; if (evt != null) evt(c, message); };
			connection.Disconnected += c => { var evt = Disconnected; if (evt != null) evt(c); if (!_stopped) Launch(); };
			connection.Error += (c, exception) => OnError(exception);
			_connection = connection;

			var connected = Connected;
			if (connected != null) connected(connection);
			connection.Open();
			if (_stopped) connection.Close();
		}

		/// <summary>
		/// The server's first byte says that it has accepted this client. A connection that only
		/// reached the queue of a server that is going away never gets it, and is tried again.
		/// </summary>
		private static bool ReceivedHello(Stream stream)
		{
			var read = stream.ReadAsync(new byte[1], 0, 1);
			try { return read.Wait(HelloTimeout_ms) && read.Result == 1; }
			catch (AggregateException) { return false; }
		}

		private void OnError(Exception exception)
		{
			var evt = Error;
			if (evt != null) evt(exception);
		}
	}
}
