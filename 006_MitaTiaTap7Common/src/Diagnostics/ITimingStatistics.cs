namespace MitaTia.Tap7.Common.Diagnostics {
    /// <summary>
    /// Interface for access to timing statistics (Samples, Minimum, Maximum, Average, etc) reporting
    /// </summary>
    public interface ITimingStatistics {
        /// <summary>
        /// Resets every statistic below to its empty state.
        /// </summary>
        void Clear();       // method clears the accumulated timing statistics

        int NumSamples { get; }
        double Min { get; }
        double Max { get; }
        /// <summary>
        /// Depends on NumSamples; an implementer must decide what to return when it is zero.
        /// </summary>
        double Ave { get; }
        double Total { get; }
    }
}
