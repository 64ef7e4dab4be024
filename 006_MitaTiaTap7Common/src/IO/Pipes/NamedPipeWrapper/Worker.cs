using System;
using System.Threading;

namespace MitaTia.Tap7.Common.IO.Pipes.NamedPipeWrapper
{
	/// <summary>
	/// Runs one action on a background thread and reports how it ended.
	/// </summary>
	internal class Worker
	{
		public event WorkerSucceededEventHandler Succeeded;
		public event WorkerExceptionEventHandler Error;

		public void DoWork(Action action)
		{
			new Thread(() => Run(action)) { IsBackground = true, Name = "NamedPipeWrapper.Worker" }.Start();
		}

		private void Run(Action action)
		{
			try
			{
				action();
			}
			catch (Exception e)
			{
				if (Error != null) Error(e);
				return;
			}
			if (Succeeded != null) Succeeded();
		}
	}
}
