/*
 * Holds the outcome of a space-diversity calculation: both per-path reliability results, the
 * improvement factor, which path's figures were used, and the improved outage and reliability, all
 * set once in the constructor.
 */
using MitaTia.Tap7.Common.Utility.Extensions;


namespace MitaTia.Tap7.RF
{
    public class SpaceDiversityImprovementResult : ISpaceDiversityImprovementResult
    {
        public SpaceDiversityImprovementResult(IMicrowaveReliabilityResult primary, 
            IMicrowaveReliabilityResult diversity, double improvement, DiversityMode mode,
            double outageProportion, double reliabilityProportion)
        {
            primary.ThrowIfNull<IMicrowaveReliabilityResult>();
            diversity.ThrowIfNull<IMicrowaveReliabilityResult>();

            Primary = primary;
            Diversity = diversity;
            Improvement = improvement;
            // Callers that chain frequency or combined diversity read Mode to choose Primary or
            // Diversity as the base result.
            Mode = mode;
            OutageProportion = outageProportion;
            ReliabilityProportion = reliabilityProportion;
        }

        public IMicrowaveReliabilityResult Primary { get; private set; }

        public IMicrowaveReliabilityResult Diversity { get; private set; }
        public double Improvement { get; private set; }
        public DiversityMode Mode { get; private set; }
        public double OutageProportion { get; private set; }
        public double ReliabilityProportion { get; private set; }
    }
}
