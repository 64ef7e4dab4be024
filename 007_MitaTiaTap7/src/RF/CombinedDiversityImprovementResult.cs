/*
 * Holds the result of a combined diversity improvement calculation as three read-only doubles: the
 * improvement, the outage proportion and the reliability proportion, all set once by the
 * constructor.
 */
namespace MitaTia.Tap7.RF
{
    public class CombinedDiversityImprovementResult : ICombinedDiversityImprovementResult
    {
        public CombinedDiversityImprovementResult(double improvement, double outageProportion, double reliabilityProportion)
        {
            Improvement = improvement;
            OutageProportion = outageProportion;
            ReliabilityProportion = reliabilityProportion;
        }

        public double Improvement { get; private set; }
        public double OutageProportion { get; private set; }
        public double ReliabilityProportion { get; private set; }
    }
}
