/*
 * Immutable carrier for a frequency diversity improvement result: the constructor stores the
 * improvement, outage proportion and reliability proportion, and the private setters keep them
 * fixed afterwards.
 */
namespace MitaTia.Tap7.RF
{
    public class FrequencyDiversityImprovementResult : IFrequencyDiversityImprovementResult
    {
        public FrequencyDiversityImprovementResult(double improvement, double outageProportion, double reliabilityProportion)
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
