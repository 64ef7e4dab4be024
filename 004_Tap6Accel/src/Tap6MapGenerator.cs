/*
 * Queues task ids and launches the mapper executable on them in batches of at most 20, one process
 * at a time. Callers add ids with AddTask, start with GenerateMaps, then poll IsMapGenDone, which
 * launches the next batch whenever the current process has exited and ids remain. The queue, the
 * current process and the original task count are shared between these calls.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Text;

namespace Tap6Accel
{
	class Tap6MapGenerator
	{
		#region Members
		private readonly List<int> _taskIdList = new List<int>();

		#region Dependencies
		private Tap6AccelCmdLine _cmdLine;
		private IAccelModelStatusReporter _statusReporter;
		#endregion
		//-----------------------------------------------------------
		#region Map generation
		public Process MapGenProcess { get; private set; }
		public DateTime StartTime { get; private set; }
		public TimeSpan RunTime { get { return DateTime.Now - StartTime; } }
		public Boolean StartedSuccessfully { get; private set; }
		private int _nOriginalTasks;
		#endregion
		#endregion

		/// <summary>
		/// Returns true when nothing was started or the last batch has exited. Returns false while
		/// waiting or right after starting another batch, so callers keep polling until true.
		/// </summary>
		public Boolean IsMapGenDone(int timeout_ms)
		{
			if (!StartedSuccessfully) return true;
			if (MapGenProcess == null) return true;

			Boolean b = MapGenProcess.WaitForExit(timeout_ms);
			if (b && _taskIdList.Count > 0)
			{
				// there are more tasks to map, so launch another mapping task
				LaunchMapGenerationTask();
				b = false;
			}
			return b;
		}
		public void AddTask(int taskId)
		{
			_taskIdList.Add(taskId);
		}

		#region Map Generation

		public Process GenerateMaps(Tap6AccelCmdLine cmdLine, IAccelModelStatusReporter statusReporter)
		{
			this._cmdLine = cmdLine;
			this._statusReporter = statusReporter;
			_statusReporter.Section("Launching Mapper for Accelerated Tasks");
			if (_taskIdList.Count == 0)
			{
				_statusReporter.SetMessage("No accelerated tasks to map", false);
				return null;
			}

			// Kept so LaunchMapGenerationTask can tell a single-batch run from a multi-batch one.
			_nOriginalTasks = _taskIdList.Count;

			LaunchMapGenerationTask();
			return MapGenProcess;
		}

		private void LaunchMapGenerationTask()
		{
			String taskList = PopNTasks(20); // SWHDCovRun seems to have problems if you request too many maps at once

			_statusReporter.SetMessage("Tasks: " + taskList, false);
			// With 45 tasks the batches are 20, 20 and 5: the first two get /OPEN_NO_MAP=1 and the
			// last gets /OPEN_ONLY_LAST_MAP=1. With 20 or fewer tasks there is one batch and no
			// flag.
			String generateMapOnlyOnFinalPass = _taskIdList.Count == 0 ? "/OPEN_ONLY_LAST_MAP=1" : "/OPEN_NO_MAP=1";
			if (_nOriginalTasks <= 20) { generateMapOnlyOnFinalPass = String.Empty; }
			String all = String.Format("{0} /GENERATE_MAP_ONLY=1 /TASKS={1} /USER={2} /LIC={3} /APPEND_SUMMARY=Powered by TAP6.2",
				generateMapOnlyOnFinalPass, taskList, _cmdLine.Tap6User, _cmdLine.Tap6License);
			String fullpath = System.IO.Path.Combine(_cmdLine.Tap6InstallFolder, "SWHDCovRun.exe");
			ProcessStartInfo pi = new ProcessStartInfo(fullpath, all)
			{
				WorkingDirectory = _cmdLine.Tap6InstallFolder,
				UseShellExecute = false
			};

			// Cleared first, so a failed launch leaves StartedSuccessfully false and MapGenProcess
			// null, and IsMapGenDone then reports done.
			StartedSuccessfully = false;

			MapGenProcess = null;
			try
			{
				MapGenProcess = Process.Start(pi);
				StartTime = DateTime.Now;
				_statusReporter.SetMessage("Mapper is running...please wait", false);
				StartedSuccessfully = true;
			}
			catch (Exception ex)
			{
				_statusReporter.ReportException(ex);
				_statusReporter.SetMessage("Failed to launch Mapper. Please copy the contents of this status window and send it to tech support", true);
			}
		}
		private String PopNTasks(int nTasks)
		{
			// SWHDCovRun does not seem to process more than about 20 tasks at once, so only pass in 20 tasks at a time
			nTasks = Math.Min(nTasks, _taskIdList.Count);
			// Take is deferred, so Join must enumerate the slice before RemoveRange drops those
			// ids from the front of the queue.
			IEnumerable<int> taskSlice = _taskIdList.Take(nTasks);
			String taskList = String.Join(",", taskSlice);
			_taskIdList.RemoveRange(0, nTasks);
			return taskList;
		}

		/// <summary>
		/// Joins ids with commas and no trailing comma, so 3, 7, 9 gives 3,7,9.
		/// </summary>
		public static String GetCommaSeparatedTaskIdList(IList<int> taskIdList)
		{
			StringBuilder sb = new StringBuilder();
			int count = 0;
			foreach (int id in taskIdList)
			{
				if (count > 0) sb.Append(',');
				sb.Append(id);
				count++;
			}
			return sb.ToString();
		}

		#endregion
	}
}
