using System;
using System.Collections.Concurrent;
using System.IO;
using System.IO.Pipes;
using System.Runtime.Serialization.Formatters.Binary;
using System.Threading;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	/// <summary>
	/// Raised with the connection and the message that it received.
	/// </summary>
	public delegate void ConnectionMessageEventHandler<TRead, TWrite>(NamedPipeConnection<TRead, TWrite> connection, TRead message)
		where TRead : class
		where TWrite : class;

	/// <summary>
	/// One end of a connected pipe. Messages ([Serializable] objects) go through BinaryFormatter,
	/// each framed by its 4-byte length. A reader thread raises ReceiveMessage; a writer thread
	/// sends what PushMessage queues. Disconnected is raised once, when the other end goes away or
	/// Close is called.
	/// </summary>
	public class NamedPipeConnection<TRead, TWrite>
		where TRead : class
		where TWrite : class
	{
		private readonly PipeStream _stream;
		private readonly BlockingCollection<TWrite> _writeQueue = new BlockingCollection<TWrite>();
		private int _closed;
		private int _disconnected;

		public bool IsConnected { get { return _closed == 0 && _stream.IsConnected; } }

		public event ConnectionEventHandler<TRead, TWrite> Disconnected;
		public event ConnectionMessageEventHandler<TRead, TWrite> ReceiveMessage;
		public event ConnectionExceptionEventHandler<TRead, TWrite> Error;

		internal NamedPipeConnection(PipeStream stream)
		{
			_stream = stream;
		}

		/// <summary>
		/// Starts the reader and writer threads.
		/// </summary>
		internal void Open()
		{
			foreach (Action loop in new Action[] { ReadLoop, WriteLoop })
			{
				var worker = new Worker();
				worker.Succeeded += OnEnded;
				worker.Error += OnError;
				worker.DoWork(loop);
			}
		}

		/// <summary>
		/// Queues a message for the writer thread; ignored once the connection is closed.
		/// </summary>
		public void PushMessage(TWrite message)
		{
			if (!_writeQueue.IsAddingCompleted)
				_writeQueue.TryAdd(message);
		}

		public void Close()
		{
			if (Interlocked.Exchange(ref _closed, 1) != 0) return;
			_writeQueue.CompleteAdding();
			_stream.Dispose();
		}

		private void ReadLoop()
		{
			var formatter = new BinaryFormatter();
			byte[] header;
			while (_closed == 0 && (header = ReadBytes(4)) != null)
			{
				var body = ReadBytes(BitConverter.ToInt32(header, 0));
				if (body == null) break;
				var message = (TRead)formatter.Deserialize(new MemoryStream(body));
				var evt = ReceiveMessage;
				if (evt != null) evt(this, message);
			}
		}

		/// <summary>
		/// Reads exactly <paramref name="count"/> bytes; null at the end of the stream, when the
		/// other end has broken the pipe (IOException), or once closed.
		/// </summary>
		private byte[] ReadBytes(int count)
		{
			var buffer = new byte[count];
			for (int done = 0, n; done < count; done += n)
			{
				try { n = _stream.Read(buffer, done, count - done); }
				catch (IOException) { return null; }
				catch (Exception) { if (_closed != 0) return null; throw; }
				if (n == 0) return null;
			}
			return buffer;
		}

		private void WriteLoop()
		{
			var formatter = new BinaryFormatter();
			foreach (var message in _writeQueue.GetConsumingEnumerable())
			{
				var ms = new MemoryStream();
				formatter.Serialize(ms, message);
				var body = ms.ToArray();
				try
				{
					_stream.Write(BitConverter.GetBytes(body.Length), 0, 4);
					_stream.Write(body, 0, body.Length);
					_stream.Flush();
				}
				catch (Exception) { if (_closed != 0) return; throw; }
			}
		}

		private void OnError(Exception exception)
		{
			var evt = Error;
			if (evt != null) evt(this, exception);
			OnEnded();
		}

		/// <summary>
		/// Either thread ending closes the connection; the first one raises Disconnected.
		/// </summary>
		private void OnEnded()
		{
			Close();
			if (Interlocked.Exchange(ref _disconnected, 1) != 0) return;
			var evt = Disconnected;
			if (evt != null) evt(this);
		}
	}
}
