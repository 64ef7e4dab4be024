/*
 * Bundles the parts of a receive site: receiver, antenna, antenna installation, gains, losses and
 * digital specifications. The constructor passes each part through ThrowIfNull and then stores it.
 * The setters are private, so the references cannot be replaced after construction, though the
 * objects they point to may still change.
 */
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;

namespace MitaTia.Tap7.Infrastructure.Receiver

{
    public class ReceiveFacility : IReceiveFacility
    {
        #region Constructors

        public ReceiveFacility ( IReceiver                      receiver,
                                 IAntenna                       antenna,
                                 IAntennaInstallation           antennaInstallation,
                                 IReceiverGains                 gains,
                                 IReceiverLosses                losses,
                                 IReceiverDigitialSpecifications digitalSpecs )
        {

            // All six checks run before any property is assigned, so every argument is checked
            // before the facility holds any of them.
            receiver.ThrowIfNull ( );
            antenna.ThrowIfNull ( );
            antennaInstallation.ThrowIfNull ( );
            gains.ThrowIfNull ( );
            losses.ThrowIfNull ( );
            digitalSpecs.ThrowIfNull ( );

            // The instances passed in are stored as is, not copied, so later changes to, say, the
            // gains object show through this facility.
            this.Receiver = receiver;
            this.Antenna = antenna;
            this.AntennaInstallation = antennaInstallation;
            this.Gains = gains;
            this.Losses = losses;
            this.DigitalSpecs = digitalSpecs;
        }

        #endregion

        #region IReceiveFacility Members

        public IReceiver Receiver
        {
            get;
            private set;
        }

        public IAntenna Antenna
        {
            get;
            private set;
        }

        public IAntennaInstallation AntennaInstallation
        {
            get;
            private set;
        }

        public IReceiverGains Gains
        {
            get;
            private set;
        }

        public IReceiverLosses Losses
        {
            get;
            private set;
        }

        public IReceiverDigitialSpecifications DigitalSpecs
        {
            get;
            private set;
        }

        #endregion
    }
}
