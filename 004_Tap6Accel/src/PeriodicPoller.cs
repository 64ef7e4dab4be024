/*
 * Runs a caller-supplied check repeatedly on a dispatcher's thread until the check returns true,
 * then stops the timer and fires an optional completion callback. Polling starts as soon as the
 * object is constructed. The poller passes itself to both delegates so they can read PollCount,
 * RunTime and PollPeriod.
 */
using System;
using System.Windows.Threading;

namespace Tap6Accel
{
    class PeriodicPoller
    {
        Dispatcher _dispatcher;
        readonly DispatcherTimer _timer;
        readonly Func<PeriodicPoller, bool> _periodicTask;
        readonly Action<PeriodicPoller> _onPeriodicTaskComplete;

        public PeriodicPoller(Dispatcher dispatcher, Func<PeriodicPoller, bool> periodicTask, TimeSpan period, Action<PeriodicPoller> onPeriodicTaskComplete )
        {
            _dispatcher = dispatcher;

            _periodicTask = periodicTask;

            _onPeriodicTaskComplete = onPeriodicTaskComplete;

            PollPeriod = period;

            StartTime = DateTime.Now;

            // ApplicationIdle priority queues each tick behind higher-priority dispatcher work, so
            // the interval is a minimum gap rather than an exact rate.
            _timer = new DispatcherTimer(DispatcherPriority.ApplicationIdle, dispatcher);
            _timer.Interval = period;
            _timer.Tick += _timer_Tick;
            _timer.Start();
        }

        public DateTime StartTime { get; private set; }

        public TimeSpan RunTime { get { return DateTime.Now - StartTime; } }

        public int PollCount { get; private set; }

        public TimeSpan PollPeriod { get; private set; }

        void _timer_Tick(object sender, EventArgs e)
        {
            // Counted before the task runs, so the first call sees PollCount 1.
            ++PollCount;

            if ( _periodicTask(this))
            {
                _timer.Stop();

                if (_onPeriodicTaskComplete != null)
                {
                    _onPeriodicTaskComplete(this);
                }
            }
        }
    }
}
