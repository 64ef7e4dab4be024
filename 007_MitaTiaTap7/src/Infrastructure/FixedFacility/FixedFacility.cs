/*
 * Groups a site's description, WGS84 location, transmitter, antenna and antenna installation into
 * one mutable record. Each member is an auto-property with no validation, so any of them may be
 * null until a caller sets it.
 */
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.Infrastructure.FixedFacility
{
    public class FixedFacility : IFixedFacility
    {
        #region IFixedFacility Members

        public string Description
        {
            get;
            set;
        }

        public IWgs84Point Location
        {
            get;
            set;
        }

        public ITransmitter Transmitter
        {
            get;
            set;
        }

        public IAntennaInstallation AntennaInstallation
        {
            get;
            set;
        }

        public IAntenna Antenna
        {
            get;
            set;
        }
        #endregion
    }
}
