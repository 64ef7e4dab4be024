/*
 * Declares a space diversity result. It keeps the primary and diversity reliability results it
 * joined, an improvement figure, a DiversityMode, and the resulting outage and reliability
 * proportions.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.RF
{
    public interface ISpaceDiversityImprovementResult
    {
        IMicrowaveReliabilityResult Primary { get; }
        
        IMicrowaveReliabilityResult Diversity { get; }
        
        double Improvement { get; }
        
        DiversityMode Mode { get; }

        double OutageProportion { get; }

        double ReliabilityProportion { get; }
    }
}
