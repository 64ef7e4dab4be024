using System;
using NLog;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel
{
    public static class Freespace
    {
        /// <summary>
        /// C101 - E(θ)f = 106.92 + EIRP(θ) - 20 log d(θ)
        /// Where:
        ///			d(θ) - The slant path length
        ///		θ - The angle of elevation of the transmit antenna (θ) with respect to the slant path
        ///
        ///		The calculation of the elevation angle (θ) and d is shown in NTS-TC101B.
        ///		Produces a result in E(θ)f dBu 
        /// </summary>
        /// <param name="transmitter">Tx</param>
        /// <param name="txAntenna">Tx antenna</param>
        /// <param name="txAntennaInstallation">Tx antenna installation</param>
        /// <param name="txElevation_m">Tx elevation</param>
        /// <param name="azimuth_deg">azimuth angle in degrees</param>
        /// <param name="distance_m">distance</param>
        /// <param name="rxAntennaMsl_m">Antenna height</param>
        /// <param name="elGainInterpMode">the mode in which to determine the elevation gain i.e if
        /// the bisector between down tilt and up tilt is used or simply the gain at zero down tilt</param>
        public static IFreespaceResult CalculateField(ITransmitter transmitter,
            IAntenna txAntenna,
            IAntennaInstallation txAntennaInstallation,
            double txElevation_m,
            double azimuth_deg,
            double distance_m, double rxAntennaMsl_m,
            ElevationGainInterpolationMode elGainInterpMode)
        {
            transmitter.ThrowIfNull<ITransmitter>();
            txAntenna.ThrowIfNull<IAntenna>();

            // Azimuth is accepted in either direction but must stay within one full turn.
            bool validDegrees = -360 < azimuth_deg && azimuth_deg < 360;

            Validate.Require<ArgumentOutOfRangeException>(validDegrees, "-360 < azimuth_deg < 360");

            Validate.Require<ArgumentOutOfRangeException>(distance_m > 0, "Distance must be > 0");


            int decimalPlaces;
            double azGain_dBd = txAntenna.InterpolateAzimuthGain_rel_dBd(azimuth_deg,
                txAntennaInstallation, 1.0, out decimalPlaces);


            // The elevation angle comes from the transmit antenna height and the receive antenna
            // height above sea level over the ground distance.
            var slantPath = RF.SlantPath.Calculate(txAntennaInstallation.HeightMsl_m,
                rxAntennaMsl_m, distance_m);

            double angle = slantPath.Item1;
            double elGain_dBd =
                txAntenna.InterpolateElevationGainRelDbd(azimuth_deg, angle,
                    txAntennaInstallation,
                    elGainInterpMode, 1.0, out decimalPlaces);


            // Antennas flagged as unity gain in a plane add no pattern gain from that plane.
            double azErp_dBm = txAntenna.AzimuthUnityGain
                         ? transmitter.TxErp_dBm
                         : transmitter.TxErp_dBm + azGain_dBd;

            double azElErp_dBm = txAntenna.ElevationUnityGain
                               ? azErp_dBm
                               : azErp_dBm + elGain_dBd;

            if (distance_m <= 0)
            {
                LogManager.GetCurrentClassLogger().Error("Distance invalid {0} m", distance_m);
            }

            // Free-space field in dBu, from ERP in dBm and distance in metres, e.g. 30 dBm at
            // 10000 m gives 106.92 + 30 - 80 = 56.92 dBu. The slant path length is used here,
            // not the horizontal distance.
            double field_dBu = 106.92 + azElErp_dBm - 20 * Math.Log10(slantPath.Item2);

            FreespaceResult result = new FreespaceResult()
            {
                AzimuthAntennaGain_dBd = azGain_dBd,
                AzimuthErp_dBm = azErp_dBm,
                AzElAntennGain_dBd = elGain_dBd,
                AzElErp_dBm = azElErp_dBm,
                FreespaceField_dBu = field_dBu
            };

            return result;
        }
    }
}
