using System;
using System.IO.Pipes;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	/// <summary>
	/// Connects to a NamedPipeServer of the same pipe name on this machine. Start returns at once;
	/// Connected is raised when the server has accepted. Messages pushed before then are dropped.
	/// </summary>
	public class NamedPipeClient<T> where T : class
	{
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
			var stream = new NamedPipeClientStream(".", _pipeName, PipeDirection.InOut, PipeOptions.Asynchronous);
			while (!stream.IsConnected)
			{
				if (_stopped) { stream.Dispose(); return; }
				try { stream.Connect(100); }
				catch (TimeoutException) { }
			}

			var connection = new NamedPipeConnection<T, T>(_pipeName, stream);
			connection.ReceiveMessage += (c, message) => { var evt = ServerMessage; if (evt != null) evt(c, message); };
			connection.Disconnected += c => { var evt = Disconnected; if (evt != null) evt(c); };
			connection.Error += (c, exception) => OnError(exception);
			_connection = connection;

			var connected = Connected;
			if (connected != null) connected(connection);
			connection.Open();
			if (_stopped) connection.Close();
		}

		private void OnError(Exception exception)
		{
			var evt = Error;
			if (evt != null) evt(exception);
		}
	}
}
