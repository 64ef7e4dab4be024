/*
 * Groups the receive side of a link: the receiver, its antenna and installation, its gains and
 * losses, and its digital specifications. These are the receiver-side inputs that
 * IMicrowaveReliabilityEngine.CalculateCfm takes, apart from the antenna gain, which is passed
 * there as a double.
 */
#region using
using MitaTia.Tap7.Infrastructure.Antenna;
#endregion // using

namespace MitaTia.Tap7.Infrastructure.Receiver
{
    public interface IReceiveFacility
    {
        IReceiver Receiver { get; }

        IAntenna Antenna { get; }

        IAntennaInstallation AntennaInstallation { get; }

        IReceiverGains Gains { get; }

        IReceiverLosses Losses { get; }

        IReceiverDigitialSpecifications DigitalSpecs { get; }
    }
}
