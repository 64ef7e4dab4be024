/*
 * Holds the ordered task ids from the command line and a cursor over them. GetNextTask builds a
 * model for the id at the cursor and advances it, while ids pushed with PushTap6Task are collected
 * separately.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility;

namespace Tap6Accel
{
	class TaskBatch
	{
		#region Members
		private readonly Tap6AccelCmdLine _cmdLine;
		private readonly IAccelModelStatusReporter _statusReporter;
		private int _iTaskId;
		private readonly List<int> _taskIdList = new List<int>();
		private readonly List<int> _tap6IdList = new List<int>();
		#endregion

		public TaskBatch(Tap6AccelCmdLine cmdLine, IAccelModelStatusReporter statusReporter)
		{
			_cmdLine = cmdLine;
			_statusReporter = statusReporter;
			// A positive TaskId wins over TaskIdBatch. An empty batch is accepted and gives no
			// tasks.
			if (_cmdLine.TaskId > 0)
			{
				_taskIdList.Add(_cmdLine.TaskId);
			}
			else if (_cmdLine.TaskIdBatch == null)
			{
				throw new ArgumentException("No task id was given: use -TaskId or -TaskIdBatch.");
			}
			else
			{
				foreach (var id in _cmdLine.TaskIdBatch) _taskIdList.Add(id);
			}
		}

		public int CurrentTaskId
		{
			// Shows the id the next GetNextTask will load, not the current Model's. With ids 5 and
			// 8, it returns 8 after one GetNextTask and -1 once all are used.
			get
			{
				int iRet = -1;
				if (_iTaskId < _taskIdList.Count)
				{
					iRet = _taskIdList[_iTaskId];
				}
				return iRet;
			}
		}
		public Boolean MoreTasks
		{
			get
			{
				return _iTaskId < _taskIdList.Count;
			}
		}
		public IList<int> TaskIdList
		{
			get
			{
				return _taskIdList;
			}
		}
		public IList<int> Tap6TaskList
		{
			get
			{
				return _tap6IdList;
			}
		}
		public void PushTap6Task(int id)
		{
			_tap6IdList.Add(id);
		}

		public Tap6AccelModel Model { get; set; }
		public Boolean GetNextTask(GeoModule gm)
		{
			Boolean bRet = false;
			if (_iTaskId < _taskIdList.Count)
			{
				int id = _taskIdList[_iTaskId];
				_iTaskId++;
				Model = new Tap6AccelModel(id, _cmdLine, _statusReporter, gm);
				bRet = true;
			}
			return bRet;
		}
	}
}
