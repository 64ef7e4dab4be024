#region using

#endregion // using

namespace MitaTia.Tap7.RF
{
    /// <summary>
    /// Declares a frequency diversity result with the same three figures as the space and combined
    /// diversity results.
    /// </summary>
    public interface IFrequencyDiversityImprovementResult
    {
        double Improvement { get; }
        
        double OutageProportion { get; }

        double ReliabilityProportion { get; }
    }
}
