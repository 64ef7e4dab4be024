using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Transmitter;

namespace MitaTia.Tap7.Infrastructure.MobileFacility
{
    /// <summary>
    /// This class describes a mobile transmitter whose height can be referenced to the ground or to
    /// mean sea level.
    /// </summary>
    public class MobileFacility : IMobileFacility
    {
        #region IMobileFacility Members

        public string Description
        {
            get;
            set;
        }


        public ITransmitter Transmitter
        {
            get;
            set;
        }


        public double Height_m
        {
            get;
            set;
        }

        /// <summary>
        /// Otherwise, it is MSL
        /// </summary>
        public bool IsAglReferencedHeight
        {
            get;
            set;
        }


        /// <summary>
        /// Calculate either AGL or MSL returning the MSL relative to elevation provided
        /// </summary>
        public double CalcHeightMsl_m(double elevation_m)
        {
            // For an AGL height, the ground elevation is added. For example, 10 m AGL on 250 m
            // terrain gives 260 m MSL.
            if (!this.IsAglReferencedHeight)
                return this.Height_m;
            else
                return this.Height_m + elevation_m;
        }

        /// <summary>
        /// Calculate either AGL or MSL returning the AGL relative to the elevation provided
        /// </summary>
        public double CalcHeightAgl_m(double elevation_m)
        {
            // For an MSL height, the ground elevation is subtracted. For example, 260 m MSL on 250
            // m terrain gives 10 m AGL. The result is negative when the height is below the
            // terrain.
            if (this.IsAglReferencedHeight)
                return this.Height_m;
            else
                return this.Height_m - elevation_m;
        }

        #endregion
    }
}
