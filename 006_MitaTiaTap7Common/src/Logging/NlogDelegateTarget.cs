using System;
using NLog;
using NLog.Targets;

namespace MitaTia.Tap7.Common.Logging
{
  /// <summary>
  /// NLog target (https://github.com/NLog/NLog/wiki/Extending-NLog#nlogtarget)
  /// that simply provides events on each log entry that need to be wrritten.
  /// </summary>
  /// <remarks>
  /// No configuration is needed for this target class.
  /// </remarks>
  public class NlogDelegateTarget : Target
  {
    /// <summary>
    /// Indicates the subscribers that a log entry has to be written.
    /// </summary>
    public event Action<LogEventInfo> LogEventReceived;

    /// <inheritdoc />
    protected override void Write(LogEventInfo logEvent)
    {
      // Null-checked so that writing with no subscriber or a null event does nothing. Handlers run
      // on the logging thread.
      if (LogEventReceived != null && logEvent != null)
      {
        LogEventReceived(logEvent);
      }
    }
  }
}
