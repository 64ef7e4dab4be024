using System;
using System.Diagnostics;

namespace MitaTia.Tap7.Common.Diagnostics {
    /// <summary>
    /// Stopwatch-based timer. Times are in seconds (the ms members in milliseconds). Elapsed adds
    /// up every Start/Stop interval since Reset; Split is the last (or running) interval. Each Stop
    /// adds that interval as a sample to the statistics, which only Clear empties.
    /// </summary>
    public class StatisticalDiagnosticTimer : IStatisticalDiagnosticTimer {
        private readonly Stopwatch _stopwatch = new Stopwatch();
        private TimeSpan _splitStart;
        private TimeSpan _split;

        public string Name { get; set; }
        public string Description { get; set; }

        public void Start() {
            _splitStart = _stopwatch.Elapsed;
            _stopwatch.Start();
        }

        /// <summary>Stops the timer and returns Elapsed; a stop while not running adds no sample.</summary>
        public double Stop() {
            if (_stopwatch.IsRunning) {
                _stopwatch.Stop();
                _split = _stopwatch.Elapsed - _splitStart;
                AddSample(_split.TotalSeconds);
            }
            return Elapsed;
        }

        public void Reset() {
            _stopwatch.Reset();
            _splitStart = _split = TimeSpan.Zero;
        }

        public double Elapsed { get { return _stopwatch.Elapsed.TotalSeconds; } }
        public double Elapsedms { get { return _stopwatch.Elapsed.TotalMilliseconds; } }
        public double Split { get { return CurrentSplit.TotalSeconds; } }
        public double Splitms { get { return CurrentSplit.TotalMilliseconds; } }

        private TimeSpan CurrentSplit { get { return _stopwatch.IsRunning ? _stopwatch.Elapsed - _splitStart : _split; } }

        private void AddSample(double s) {
            Min = (NumSamples == 0 || s < Min) ? s : Min;
            Max = (NumSamples == 0 || s > Max) ? s : Max;
            Total += s;
            NumSamples++;
        }

        public void Clear() {
            NumSamples = 0;
            Min = Max = Total = 0.0;
        }

        public int NumSamples { get; private set; }
        public double Min { get; private set; }
        public double Max { get; private set; }
        /// <summary>Zero when there are no samples.</summary>
        public double Ave { get { return (NumSamples == 0) ? 0.0 : Total / NumSamples; } }
        public double Total { get; private set; }
    }
}
