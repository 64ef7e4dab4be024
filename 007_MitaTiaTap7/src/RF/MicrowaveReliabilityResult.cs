/*
 * Holds one path's reliability outcome: the fade-margin result it came from, the multipath outage
 * proportion and the reliability proportion, all set once in the constructor.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.RF
{
    public class MicrowaveReliabilityResult : IMicrowaveReliabilityResult
    {
        /// <summary>
        /// Stores both proportions as given with no range check; only cfmr must be non-null.
        /// </summary>
        public MicrowaveReliabilityResult(ICompositeFadeMarginResult cfmr,
            double outageProportion,
            double reliabilityProportion)
        {
            cfmr.ThrowIfNull<ICompositeFadeMarginResult>();

            CompositeFadeMargin = cfmr;
            OutageProportion = outageProportion;
            ReliabilityProportion = reliabilityProportion;
        }

        public ICompositeFadeMarginResult CompositeFadeMargin
        {
            get; 
            private set;
        }

        /// <summary>
        /// Multipath outage proportion (undp)
        /// </summary>
        public double OutageProportion { get; private set; }

        public double ReliabilityProportion { get; private set; }
    }
}
