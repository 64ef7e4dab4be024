namespace MitaTia.Tap7.Common.Diagnostics {
    /// <summary>
    /// A diagnostic timer that also keeps statistics of its timed intervals, one sample per Start/Stop.
    /// </summary>
    public interface IStatisticalDiagnosticTimer : IDiagnosticTimer, ITimingStatistics {
    }
}
