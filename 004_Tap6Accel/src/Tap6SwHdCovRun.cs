/*
 * Starts the coverage executable from the install folder once on the whole task id list, with user
 * and licence arguments. It exposes the process, its start time and whether the launch succeeded.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Tap6Accel
{
	class Tap6SwHdCovRun
	{
		public Process CovRunProcess { get; private set; }
		public DateTime StartTime { get; private set; }
		public TimeSpan RunTime { get { return DateTime.Now - StartTime; } }
		public Boolean StartedSuccessfully { get; private set; }

		public Process Run(IList<int> tap6TaskIdList, Tap6AccelCmdLine cmdLine, IAccelModelStatusReporter statusReporter)
		{
			statusReporter.Section("Running TAP 6.1 Tasks");
			// Unlike map generation, all ids go on one command line, with no 20-task batching.
			String taskList = Tap6MapGenerator.GetCommaSeparatedTaskIdList(tap6TaskIdList);
			statusReporter.SetMessage("Tasks: " + taskList, false);
			String fullpath = System.IO.Path.Combine(cmdLine.Tap6InstallFolder, "SWHDCovRun.exe");
			String all = String.Format("/TASKS={0} /USER={1} /LIC={2}", taskList, cmdLine.Tap6User, cmdLine.Tap6License);
			ProcessStartInfo pi = new ProcessStartInfo(fullpath, all)
			{
				WorkingDirectory = cmdLine.Tap6InstallFolder,
				UseShellExecute = false
			};

			// A start exception is reported and leaves CovRunProcess as it was, so the returned
			// process is null unless an earlier Run set it.
			try
			{
				CovRunProcess = Process.Start(pi);
				StartTime = DateTime.Now;
				statusReporter.SetMessage("SWHDCovRun is running...please wait", false);
				StartedSuccessfully = true;
			}
			catch (Exception ex)
			{
				statusReporter.ReportException(ex);
				statusReporter.SetMessage("Failed to launch SWHDCovRun. Please copy the contents of this status window and send it to tech support", true);
			}
			return CovRunProcess;
		}
	}
}
