namespace MitaTia.Tap7.Common.Diagnostics {
    /// <summary>
    /// Represents a named "stopwatch" type of timer which tracks "Elapsed" and "Split" timing
    /// </summary>
    public interface IDiagnosticTimer {
        string Name { get; }
        string Description { get; }

        void Start();
        /// <summary>
        /// Returns a double, presumably the elapsed time; the unit is whatever the implementer
        /// uses.
        /// </summary>
        double Stop();
        void Reset();

        double Elapsed { get; }
        /// <summary>
        /// The ms-suffixed members give the same quantity in milliseconds.
        /// </summary>
        double Elapsedms { get; }

        double Split { get; }
        double Splitms { get; }
    }
}
