/*
 * Declares a fixed site that bundles a description, an IWgs84Point location, a transmitter, an
 * antenna and that antenna's installation. The antenna and installation are the pair that
 * IAntenna's gain interpolation methods take together.
 */
#region using
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
#endregion // using

namespace MitaTia.Tap7.Infrastructure.FixedFacility
{
    public interface IFixedFacility
    {
        string Description { get; }

        IWgs84Point Location { get; }

        ITransmitter Transmitter { get; }

        IAntenna Antenna { get; }

        IAntennaInstallation AntennaInstallation { get; }
    }
}
