/*
 * Declares a staged microwave link reliability calculation. CalculateCfm turns the transmitter,
 * receiver, their gains and losses, the antenna gains, the path length and any extra path loss
 * into a composite fade margin result. A reliability method turns that result into an outage and
 * reliability figure. Space diversity joins two such reliability results, frequency diversity
 * builds on either one, and the combined methods merge both. Each stage after the first has an
 * analog and a digital variant.
 */
#region using
using MitaTia.Tap7.Infrastructure.Receiver;
using MitaTia.Tap7.Infrastructure.Transmitter;
#endregion // using

namespace MitaTia.Tap7.RF
{
    public interface IMicrowaveReliabilityEngine
    {
        /// <summary>
        /// Antenna gains arrive as plain _dBi doubles rather than IAntenna objects, so the caller
        /// must work out the gain along the path before calling. requiredField_dBu may be null.
        /// </summary>
        ICompositeFadeMarginResult CalculateCfm(ITransmitter tx, double txPathAntennaGain_dBi, ITransmitterLosses txLosses, IReceiver rx, double rxPathAntennaGain_dBi, IReceiverGains rxGains, IReceiverLosses rxLosses, IReceiverDigitialSpecifications digitalSpecs, double? requiredField_dBu, double pathLength_m, double additionalPathLoss_dB);

        /// <summary>
        /// Takes a finished composite fade margin result, so CalculateCfm must run first. The
        /// terrain and climate factors and the frequency are passed on each call rather than read
        /// from cfmr.
        /// </summary>
        IMicrowaveReliabilityResult CalculateDigitalReliability(ICompositeFadeMarginResult cfmr, double a_terrain_factor, double b_climate_factor, double frequency_MHz, double pathLength_m);

        IMicrowaveReliabilityResult CalculateAnalogReliability(ICompositeFadeMarginResult cfmr, double a_terrain_factor, double b_climate_factor, double frequency_MHz, double pathLength_m);

        /// <summary>
        /// Needs two reliability results computed beforehand, one labelled primary and one labelled
        /// diversity, together with the antenna spacing and the path length.
        /// </summary>
        ISpaceDiversityImprovementResult CalculateAnalogSpaceDiversityImprovement(IMicrowaveReliabilityResult primary, IMicrowaveReliabilityResult diversity, double frequency_MHz, double antennaSpacing_m, double pathLength_m);

        ISpaceDiversityImprovementResult CalculateDigitalSpaceDiversityImprovement(IMicrowaveReliabilityResult primary, IMicrowaveReliabilityResult diversity, double frequency_MHz, double antennaSpacing_m, double pathLength_m);

        /// <summary>
        /// The frequency diversity methods are overloaded: one form starts from a single primary
        /// reliability result, and the other starts from a space diversity result, so frequency
        /// diversity can be stacked on top of space diversity. Both take the ITransmitter, which
        /// carries the nullable DiversityFrequency_MHz.
        /// </summary>
        IFrequencyDiversityImprovementResult CalculateAnalogFrequencyDiversityImprovement(ITransmitter tx, IMicrowaveReliabilityResult primary);

        IFrequencyDiversityImprovementResult CalculateAnalogFrequencyDiversityImprovement(ITransmitter tx, ISpaceDiversityImprovementResult spaceDiversityImprovementResults);

        IFrequencyDiversityImprovementResult CalculateDigitalFrequencyDiversityImprovement(ITransmitter tx, IMicrowaveReliabilityResult primary);

        IFrequencyDiversityImprovementResult CalculateDigitalFrequencyDiversityImprovement(ITransmitter tx, ISpaceDiversityImprovementResult spaceDiversityImprovementResults);

        /// <summary>
        /// Needs both a space diversity result and a frequency diversity result, so both of those
        /// stages must have run before this one.
        /// </summary>
        ICombinedDiversityImprovementResult CalculateCombinedAnalogDiversityImprovement(ISpaceDiversityImprovementResult spaceDiversityImprovementResult, IFrequencyDiversityImprovementResult frequencyDiversityImprovementResult);

        ICombinedDiversityImprovementResult CalculateCombinedDigitalDiversityImprovement(ISpaceDiversityImprovementResult spaceDiversityImprovementResult, IFrequencyDiversityImprovementResult frequencyDiversityImprovementResult);
    }
}
