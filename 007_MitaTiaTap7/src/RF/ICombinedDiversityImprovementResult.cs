#region using

#endregion // using

namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Declares the result of combining space and frequency diversity as an improvement figure with
    /// outage and reliability proportions.
    /// </summary>
    public interface ICombinedDiversityImprovementResult
    {
        double Improvement { get; }

        double OutageProportion { get; }

        double ReliabilityProportion { get; }
    }
}
