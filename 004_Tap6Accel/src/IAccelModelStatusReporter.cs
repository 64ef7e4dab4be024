/*
 * Channel through which launchers and study workers report messages, errors and section headings.
 */
using System;

namespace Tap6Accel {
	public interface IAccelModelStatusReporter
	{
		void SetMessage(String msg, Boolean bIsError);
		void ReportException(Exception ex);
		void Section(String msg);
	}
}
