/*
 * Computes microwave link budgets and multipath reliability, then the improvement from space,
 * frequency and combined diversity. The expected order is CalculateCfm to get thermal and
 * composite fade margins, then CalculateAnalogReliability or CalculateDigitalReliability to turn a
 * margin into an outage proportion, then the space and frequency diversity methods, whose factors
 * the CalculateCombined methods multiply together. Each analog method works from the thermal fade
 * margin and each digital one from the composite fade margin; otherwise the paired methods share
 * the same private formulas. The class holds no fields, so every call depends only on its
 * arguments.
 */
using System;
using System.Linq;
using NLog;
using MitaTia.Tap7.Infrastructure.Receiver;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.RF
{
    public sealed class MicrowaveReliabilityEngine : IMicrowaveReliabilityEngine
    {
        /// <summary>
        /// Builds the link budget in dB in one of two modes. When requiredField_dBu is given,
        /// sensitivity comes from that field strength and only transmit-side gains and losses
        /// count; otherwise the receiver's own sensitivity is used and receive antenna gain,
        /// receiver gains and receiver losses are folded in. Composite fade margin adds any digital
        /// margins to the thermal one by power sum.
        /// </summary>
        public ICompositeFadeMarginResult CalculateCfm(ITransmitter tx, 
            double txPathAntennaGain_dBi,
            ITransmitterLosses txLosses, 
            IReceiver rx, 
            double rxPathAntennaGain_dBi, 
            IReceiverGains rxGains,
            IReceiverLosses rxLosses, 
            IReceiverDigitialSpecifications digitalSpecs,
            double? requiredField_dBu,
            double pathLength_m,
            double additionalPathLoss_dB)
        {
            // rx must be non-null in both modes; rxGains and rxLosses are checked only in the
            // receiver-sensitivity mode below.
            tx.ThrowIfNull<ITransmitter>();
            rx.ThrowIfNull<IReceiver>();
            txLosses.ThrowIfNull<ITransmitterLosses>();

            Validate.Require<ArgumentException>(pathLength_m > 0,
                "Path length must be > 0");

            // Free-space loss with distance in metres and frequency in MHz, e.g. 10000 m at 1000
            // MHz gives 80 + 60 - 27.53 = 112.47 dB.
            double freeSpacePathLoss_dB = 20 * Math.Log10(pathLength_m) +
                                          20 * Math.Log10(tx.TxFrequency_MHz) - 27.53;

            double sensitivity_dBm;
            double eirp_dBm;
            double totalPathLoss_dB;

            if (requiredField_dBu.HasValue)
            {
                // Converts the required field in dBu to a power in dBm at this frequency, e.g. 40
                // dBu at 1000 MHz gives 40 - 60 - 77.2 = -97.2 dBm.
                sensitivity_dBm = requiredField_dBu.Value -
                             20*Math.Log10(tx.TxFrequency_MHz) - 77.2;

                // In this mode rxGains and rxLosses are never read, so they may be null.
                eirp_dBm = tx.TxErp_dBm + txPathAntennaGain_dBi;

                totalPathLoss_dB = freeSpacePathLoss_dB + 
                    additionalPathLoss_dB + txLosses.TotalLosses_dB;
            }
            else
            {
                rxGains.ThrowIfNull<IReceiverGains>();
                rxLosses.ThrowIfNull<IReceiverLosses>();

                sensitivity_dBm = rx.Sensitivity_dBm;

                // Here eirp_dBm also carries the receive antenna gain and receiver gains, so the
                // stored value is the sum of all gains on the path, not transmit side only.
                eirp_dBm = tx.TxErp_dBm + txPathAntennaGain_dBi + rxPathAntennaGain_dBi +
                    rxGains.TotalGains_dB;

                totalPathLoss_dB = freeSpacePathLoss_dB + additionalPathLoss_dB +
                    txLosses.TotalLosses_dB +
                    rxLosses.TotalLosses_dB;
            }
           
            // Example: eirp 50 dBm and total loss 120 dB give -70 dBm; with sensitivity -90 dBm
            // the thermal fade margin on the next line is 20 dB.
            double receivedPower_dBm = eirp_dBm - totalPathLoss_dB;

            double thermalFadeMargin_dB = receivedPower_dBm - sensitivity_dBm;

            double compositeFadeMargin_dB = thermalFadeMargin_dB;

            // Composite margin is -10 log10 of the sum of 10^(-m/10) over the thermal margin and
            // each digital margin that has a value, e.g. thermal 40 dB with dispersive 40 dB gives
            // 40 - 3.01 = 36.99 dB; it is always below the smallest margin included.
            if (digitalSpecs != null)
            {
                bool hasSomeDigitalSpecificationSpecified = false;

                double sum = Math.Pow(10, -thermalFadeMargin_dB/10);

                if (digitalSpecs.DispersiveFadeMargin_dB.HasValue)
                {
                    sum += Math.Pow(10, -digitalSpecs.DispersiveFadeMargin_dB.Value/10);
                    hasSomeDigitalSpecificationSpecified = true;
                }

                if (digitalSpecs.AdjacentChannelInterferenceFadeMargin_dB.HasValue)
                {
                    sum += Math.Pow(10, -digitalSpecs.AdjacentChannelInterferenceFadeMargin_dB.Value/10);
                    hasSomeDigitalSpecificationSpecified = true;
                }


                if (digitalSpecs.ExternalInterferenceFadeMargin_dB.HasValue)
                {
                    sum += Math.Pow(10, -digitalSpecs.ExternalInterferenceFadeMargin_dB.Value/10);
                    hasSomeDigitalSpecificationSpecified = true;
                }

                // With a specs object whose three margins are all null, the sum holds only the
                // thermal term and the composite margin stays equal to the thermal margin.
                if (hasSomeDigitalSpecificationSpecified)
                {
                    compositeFadeMargin_dB = -10*Math.Log10(sum);
                }
            }

            CompositeFadeMarginResult cfm = new CompositeFadeMarginResult(requiredField_dBu, freeSpacePathLoss_dB,
                eirp_dBm, totalPathLoss_dB, receivedPower_dBm, thermalFadeMargin_dB, compositeFadeMargin_dB);

            return cfm;
        }

        /// <summary>
        /// Analog reliability is driven by the thermal fade margin alone.
        /// </summary>
        public IMicrowaveReliabilityResult CalculateAnalogReliability(
            ICompositeFadeMarginResult cfmr,
            double a_terrain_factor,
            double b_climate_factor,
            double frequency_MHz, 
            double pathLength_m)
        {
            cfmr.ThrowIfNull<ICompositeFadeMarginResult>();

            Validate.Require<ArgumentException>(pathLength_m > 0, "Path length must be > 0");
            Validate.Require<ArgumentException>(frequency_MHz > 0, "Frequency must be > 0");

            var result = Reliability(cfmr, a_terrain_factor, b_climate_factor, frequency_MHz,
                pathLength_m, cfmr.ThermalFadeMargin_dB);

            return result;
        }

        /// <summary>
        /// Uses the composite fade margin, which is never above the thermal one, so for the same
        /// inputs the outage proportion is at least the analog one.
        /// </summary>
        public IMicrowaveReliabilityResult CalculateDigitalReliability(
            ICompositeFadeMarginResult cfmr,
            double a_terrain_factor,
            double b_climate_factor,
            double frequency_MHz, 
            double pathLength_m)
        {
            cfmr.ThrowIfNull<ICompositeFadeMarginResult>();

            Validate.Require<ArgumentException>(pathLength_m > 0, "Path length must be > 0");
            Validate.Require<ArgumentException>(frequency_MHz > 0, "Frequency must be > 0");


            var result = Reliability(cfmr, a_terrain_factor, b_climate_factor, frequency_MHz, 
                pathLength_m, cfmr.CompositeFadeMargin_dB);


            return result;
        }

        /// <summary>
        /// Multipath outage undp = a·b·5.998e-19·f_MHz·d_m³·10^(-fm/10), with distance in metres.
        /// Example: a = 1, b = 0.25, 6000 MHz, 40000 m and fm = 40 dB give 0.0576 × 1e-4 ≈ 5.76e-6,
        /// so reliability ≈ 0.99999424.
        /// </summary>
        private MicrowaveReliabilityResult Reliability(
            ICompositeFadeMarginResult cfmr,
            double a_terrain_factor,
            double b_climate_factor,
            double frequency_MHz, 
            double pathLength_m,
            double fm)
        {
            double path3 = pathLength_m*pathLength_m*pathLength_m;

            double undp1 = a_terrain_factor * b_climate_factor * 5.998E-19 *
                              frequency_MHz * path3 * Math.Pow(10, -fm / 10);

            // Neither value is clamped, so very long paths or small margins can give an outage
            // above 1 and a negative reliability.
            double reliability = 1 - undp1;

            var result = new MicrowaveReliabilityResult(cfmr, undp1, reliability);

            return result;
        }

        /// <summary>
        /// Space diversity improvement
        /// </summary>
        /// <param name="primary">the primary result</param>
        /// <param name="diversity">the diversity result</param>
        /// <param name="frequency_MHz">carrier frequency in MHz (f)</param>
        /// <param name="antennaSpacing_m">spacing between top and bottom antenna, metres (s)</param>
        /// <param name="pathLength_m">path length in metres</param>
        /// <returns>diversity metrics</returns>
        public ISpaceDiversityImprovementResult CalculateAnalogSpaceDiversityImprovement(
            IMicrowaveReliabilityResult primary, IMicrowaveReliabilityResult diversity,
            double frequency_MHz,
            double antennaSpacing_m, 
            double pathLength_m)
        {
            primary.ThrowIfNull<IMicrowaveReliabilityResult>();
            diversity.ThrowIfNull<IMicrowaveReliabilityResult>();

            Validate.Require<ArgumentException>(pathLength_m > 0, "Path length must be > 0");
            // Zero spacing passes this check; it makes the computed improvement 0, which
            // SpaceDiversity raises to 1, leaving the outage unchanged.
            Validate.Require<ArgumentException>(antennaSpacing_m >= 0, 
                "antenna spacing must be > 0");
            Validate.Require<ArgumentException>(frequency_MHz > 0, "Frequency must be > 0");

            // Analog space diversity compares the two paths' thermal fade margins.
            var diversityValues = SpaceDiversity(primary.CompositeFadeMargin.ThermalFadeMargin_dB,
                primary.OutageProportion,
                diversity.CompositeFadeMargin.ThermalFadeMargin_dB,
                diversity.OutageProportion,
                frequency_MHz,
                antennaSpacing_m, 
                pathLength_m);

            double improvement = diversityValues.Item1;
            double undp1 = diversityValues.Item2;
            double reliability = diversityValues.Item3;
            DiversityMode useM = diversityValues.Item4;


            SpaceDiversityImprovementResult result = new SpaceDiversityImprovementResult(
                primary, diversity, improvement, useM, 
                undp1, reliability);

            return result;
        }
        

        /// <summary>
        /// Space diversity improvement
        /// </summary>
        /// <param name="primary">the primary result</param>
        /// <param name="diversity">the diversity result</param>
        /// <param name="frequency_MHz">carrier frequency in MHz (f)</param>
        /// <param name="antennaSpacing_m">spacing between top and bottom antenna, metres (s)</param>
        /// <param name="pathLength_m">path length in metres</param>
        /// <returns>diversity metrics</returns>
        public ISpaceDiversityImprovementResult CalculateDigitalSpaceDiversityImprovement(
            IMicrowaveReliabilityResult primary, IMicrowaveReliabilityResult diversity,
            double frequency_MHz,
            double antennaSpacing_m, 
            double pathLength_m)
        {
            primary.ThrowIfNull<IMicrowaveReliabilityResult>();
            diversity.ThrowIfNull<IMicrowaveReliabilityResult>();

            Validate.Require<ArgumentException>(pathLength_m > 0, "Path length must be > 0");
            Validate.Require<ArgumentException>(antennaSpacing_m >= 0,
                "antenna spacing must be > 0");
            Validate.Require<ArgumentException>(frequency_MHz > 0, "Frequency must be > 0");


            // Same calculation as the analog overload, fed with composite fade margins so digital
            // dispersion and interference limit the improvement.
            var results = SpaceDiversity(
                primary.CompositeFadeMargin.CompositeFadeMargin_dB,
                primary.OutageProportion,
                diversity.CompositeFadeMargin.CompositeFadeMargin_dB,
                diversity.OutageProportion,
                frequency_MHz,
                antennaSpacing_m,
                pathLength_m);

            double improvement = results.Item1;
            double undp1 = results.Item2;
            double reliability = results.Item3;
            DiversityMode useM = results.Item4;


            SpaceDiversityImprovementResult result = new SpaceDiversityImprovementResult(
                primary, diversity, improvement, 
                useM, 
                undp1, reliability);

            return result;
        }


        /// <summary>
        /// Frequency diversity for one reliability result, using its thermal fade margin and its
        /// un-improved outage proportion.
        /// </summary>
        public IFrequencyDiversityImprovementResult CalculateAnalogFrequencyDiversityImprovement(ITransmitter tx, IMicrowaveReliabilityResult primary)
        {
            tx.ThrowIfNull<ITransmitter>();
            primary.ThrowIfNull<IMicrowaveReliabilityResult>();

            Validate.Require<ArgumentException>(tx.DiversityFrequency_MHz.HasValue, 
                "Tx must have a diversity frequency");
            Validate.Require<ArgumentException>(tx.TxFrequency_MHz > 0, "Tx must be greater than 0");

            // Only the size of the offset matters; a diversity frequency equal to the carrier
            // gives df = 0, improvement 0, and the floor in FrequencyDiversity turns that into 1.
            double df = Math.Abs(tx.TxFrequency_MHz - tx.DiversityFrequency_MHz.Value);
            double f = tx.TxFrequency_MHz;
            double fm = primary.CompositeFadeMargin.ThermalFadeMargin_dB;
            double undp1 = primary.OutageProportion;

            var result = FrequencyDiversity(f, df, fm, undp1);

            var instructions = new FrequencyDiversityImprovementResult(result.Item1,
                result.Item2, result.Item3);

            return instructions;
        }

        /// <summary>
        /// Picks whichever per-path result the space calculation marked by Mode and applies
        /// frequency diversity to that result's own outage, not to the space-improved outage.
        /// </summary>
        public IFrequencyDiversityImprovementResult CalculateAnalogFrequencyDiversityImprovement(
            ITransmitter tx,
            ISpaceDiversityImprovementResult spaceDiversityImprovementResults)
        {
            tx.ThrowIfNull<ITransmitter>();
            spaceDiversityImprovementResults.ThrowIfNull<ISpaceDiversityImprovementResult>();

            IMicrowaveReliabilityResult res = spaceDiversityImprovementResults.Primary;

            if (spaceDiversityImprovementResults.Mode == DiversityMode.Diversity)
            {
                res = spaceDiversityImprovementResults.Diversity;
            }


            var frr = CalculateAnalogFrequencyDiversityImprovement(tx, res);

            return frr;
        }


        /// <summary>
        /// Same steps as the analog version, but the improvement is scaled by the composite fade
        /// margin.
        /// </summary>
        public IFrequencyDiversityImprovementResult CalculateDigitalFrequencyDiversityImprovement(ITransmitter tx, IMicrowaveReliabilityResult primary)
        {
            tx.ThrowIfNull<ITransmitter>();
            primary.ThrowIfNull<IMicrowaveReliabilityResult>();

            Validate.Require<ArgumentException>(tx.DiversityFrequency_MHz.HasValue,
                "Tx must have a diversity frequency");
            Validate.Require<ArgumentException>(tx.TxFrequency_MHz > 0, "Tx must be greater than 0");

            double df = Math.Abs(tx.TxFrequency_MHz - tx.DiversityFrequency_MHz.Value);
            double f = tx.TxFrequency_MHz;
            double fm = primary.CompositeFadeMargin.CompositeFadeMargin_dB;
            double undp1 = primary.OutageProportion;

            var result = FrequencyDiversity(f, df, fm, undp1);

            var instructions = new FrequencyDiversityImprovementResult(
                result.Item1,
                result.Item2, result.Item3);

            return instructions;
        }

        public IFrequencyDiversityImprovementResult CalculateDigitalFrequencyDiversityImprovement(
            ITransmitter tx,
            ISpaceDiversityImprovementResult spaceDiversityImprovementResults)
        {
            tx.ThrowIfNull<ITransmitter>();
            spaceDiversityImprovementResults.ThrowIfNull<ISpaceDiversityImprovementResult>();

            IMicrowaveReliabilityResult res = spaceDiversityImprovementResults.Primary;

            if (spaceDiversityImprovementResults.Mode == DiversityMode.Diversity)
            {
                res = spaceDiversityImprovementResults.Diversity;
            }


            var frr = CalculateDigitalFrequencyDiversityImprovement(tx, res);

            return frr;
        }




        /// <summary>
        /// Improvement factors multiply, e.g. space 18 and frequency 8 give 144. When both inputs
        /// come from this class each factor is at least 1, so the division below cannot raise the
        /// outage.
        /// </summary>
        public ICombinedDiversityImprovementResult CalculateCombinedAnalogDiversityImprovement(
            ISpaceDiversityImprovementResult spaceDiversityImprovementResult,
            IFrequencyDiversityImprovementResult frequencyDiversityImprovementResult)
        {
            spaceDiversityImprovementResult.ThrowIfNull<ISpaceDiversityImprovementResult>();
            frequencyDiversityImprovementResult.ThrowIfNull<IFrequencyDiversityImprovementResult>();

            double improvement = frequencyDiversityImprovementResult.Improvement *
                                 spaceDiversityImprovementResult.Improvement;


            IMicrowaveReliabilityResult res = spaceDiversityImprovementResult.Primary;

            if (spaceDiversityImprovementResult.Mode == DiversityMode.Diversity)
            {
                res = spaceDiversityImprovementResult.Diversity;
            }

            // The base outage is the un-improved outage of the path selected by Mode, not
            // spaceDiversityImprovementResult.OutageProportion, so the space improvement enters
            // only through the product.
            double undp1 = res.OutageProportion/improvement;

            double reliability = 1 - undp1;

            CombinedDiversityImprovementResult combined = new CombinedDiversityImprovementResult(
                improvement, undp1, reliability);

            return combined;
        }

        /// <summary>
        /// Same arithmetic as the analog version; analog versus digital is decided entirely by
        /// which space and frequency results are passed in.
        /// </summary>
        public ICombinedDiversityImprovementResult CalculateCombinedDigitalDiversityImprovement(
            ISpaceDiversityImprovementResult spaceDiversityImprovementResult,
            IFrequencyDiversityImprovementResult frequencyDiversityImprovementResult)
        {
            spaceDiversityImprovementResult.ThrowIfNull<ISpaceDiversityImprovementResult>();
            frequencyDiversityImprovementResult.ThrowIfNull<IFrequencyDiversityImprovementResult>();

            double improvement = frequencyDiversityImprovementResult.Improvement *
                                 spaceDiversityImprovementResult.Improvement;


            IMicrowaveReliabilityResult res = spaceDiversityImprovementResult.Primary;

            if (spaceDiversityImprovementResult.Mode == DiversityMode.Diversity)
            {
                res = spaceDiversityImprovementResult.Diversity;
            }

            double undp1 = res.OutageProportion/improvement;

            double reliability = 1 - undp1;

            CombinedDiversityImprovementResult combined = new CombinedDiversityImprovementResult(
                improvement, undp1, reliability);

            return combined;
        }


        /// <summary>
        /// Calculates the improvement and outage proportion
        /// resulting from frequency diversity. Both analog and
        /// digital systems use G.530.
        /// </summary>
        /// <param name="f">the carrier frequency in MHz (f)</param>
        /// <param name="df">the offset frequency (d_f) between diversity and primary
        /// frequency in MHz</param>
        /// <param name="fm">primary thermal fade margin depth in dB</param>
        /// <param name="undp1">primary path outage proportion</param>
        private Tuple<double,double,double> FrequencyDiversity(double f, double df, 
            double fm, double undp1)
        {
            // Fade margin as a linear power ratio, e.g. 30 dB gives 1000.
            double n1 = Math.Pow(10, fm/10); 
            double improvement;
            double undp2; // outage proportion (space and frequency diversification)
            double reliability;

            // Improvement is n1·df/f times a scale tied to fixed frequencies: 1 up to 2000 MHz,
            // 0.5 at exactly 4000, 0.25 at exactly 6000, 0.125 from 7000 to 8000, 0.0833 from
            // 11000 up. Any other frequency falls to the interpolating branch.
            if (f <= 2000)
            {
                improvement = df/f*n1;
            }
            else if (Math.Abs(f - 4000) < Double.Epsilon)
            {
                improvement = 0.50*df/f*n1;
            }
            else if (Math.Abs(f - 6000) < Double.Epsilon)
            {
                improvement = 0.25*df/f*n1;
            }
            else if (f >= 7000 && f <= 8000)
            {
                improvement = 0.125*df/f*n1;
            }
            else if (f >= 11000)
            {
                improvement = 0.0833*df/f*n1;
            }
            else
            {
               // Between anchor frequencies the improvement is found at the lower anchor f1 and
               // upper anchor f2, each with its own scale and with df divided by that anchor, then
               // interpolated linearly in f. One of the four inner branches sets the anchors for
               // any f between 2000 and 11000 MHz.
               double f2 = 2;
               double f1 =1;
                double imp1 = 0;
                double imp2 = 0;

                if (f < 4000)
                {
                    f2 = 4000;
                    f1 = 2000;
                    imp1 = 0.5*df/f2*n1;
                    imp2 = df/f1*n1;
                }
                else if (f < 6000)
                {
                    f2 = 6000;
                    f1 = 4000;
                    imp1 = 0.25 * df / f2 * n1;
                    imp2 = 0.5*df/f1*n1;
                }
                else if (f < 7000)
                {
                    f2 = 7000;
                    f1 = 6000;
                    imp1 = 0.125 * df / f2 * n1;
                    imp2 = 0.25*df/f1*n1;
                }
                else if (f < 11000)
                {
                    f2 = 11000;
                    f1 = 8000;
                    imp1 = 0.0833 * df / f2 * n1;
                    imp2 = 0.125*df/f1*n1;
                }

                // Example: f = 5000, df = 100, fm = 30 dB (n1 = 1000): imp2 at 4000 =
                // 0.5·100/4000·1000 = 12.5, imp1 at 6000 = 0.25·100/6000·1000 ≈ 4.17, so
                // improvement = 12.5 + 1000·(4.17 - 12.5)/2000 ≈ 8.33.
                improvement = imp2 + (f - f1) * (imp1 - imp2) / (f2 - f1);
            }

            // Factors below 1, including df = 0, become 1, so undp2 is never more than undp1.
            if (improvement < 1)
                improvement = 1;

            undp2 = undp1 / improvement;
            reliability = 1 - undp2;

            return new Tuple<double, double, double>(improvement, undp2, reliability);
        }

        /// <summary>
        /// Calculates the improvement and outage proportion
        /// resulting from space diversity. Both analog and
        /// digital systems use G.530.
        /// </summary>
        /// <param name="fm_prim">Thermal fade margin on the primary path (dB)</param>
        /// <param name="outage_prim">Outage proportion on the primary path</param>
        /// <param name="fm_div">Thermal fade margin on the diversity path</param>
        /// <param name="outage_div">Outage proportion on the diversity path</param>
        /// <param name="frequency_MHz">carrier frequency in MHz (f)</param>
        /// <param name="antennaSpacing_m">spacing between top and bottom antenna, metres (s)</param>
        /// <param name="pathLength_m">path length in metres</param>
        private Tuple<double, double, double, DiversityMode> SpaceDiversity(
            double fm_prim, double outage_prim, double fm_div, double outage_div,
            double frequency_MHz,
            double antennaSpacing_m, double pathLength_m)
        {
            // The margin used is always the smaller of the two, while the outage comes from the
            // path with the larger margin (primary on a tie); Mode is Diversity only when the
            // diversity margin is strictly larger.
            double fm = fm_div;
            double outageProp = outage_prim;
            DiversityMode useM = DiversityMode.Primary;

            if (fm_div > fm_prim)
            {
                fm = fm_prim;
                outageProp = outage_div;
                useM = DiversityMode.Diversity;
            }

            double spacingSqd = antennaSpacing_m*antennaSpacing_m;

            // Example: 6000 MHz, 10 m spacing, fm = 30 dB and 40000 m give
            // 0.0012126·6000·100·1000/40000 ≈ 18.19.
            double improvement = 0.0012126*frequency_MHz*spacingSqd*Math.Pow(10, fm/10)/
                                 pathLength_m;

            // Floored at 1 so a small spacing or margin leaves the outage unchanged instead of
            // raising it.
            if (improvement < 1)
                improvement = 1;

            double undp1 = outageProp/improvement;
            double reliability = 1 - undp1;

            return new Tuple<double, double, double, DiversityMode>(
                improvement, undp1, reliability, useM);
        }

    }
}
