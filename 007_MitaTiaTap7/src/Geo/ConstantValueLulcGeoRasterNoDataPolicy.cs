/*
 * Replaces every no-data byte raster read with one fixed byte, 0 by default, and tallies the
 * replacements in Count until ResetCount zeroes it.
 */
namespace MitaTia.Tap7.Geo
{
    public class ConstantValueLulcGeoRasterNoDataPolicy : IGeoRasterNoDataPolicy<byte>
    {
        private readonly byte _nodataValue;

        public ConstantValueLulcGeoRasterNoDataPolicy()
            : this(0)
        {
            // Empty
        }

        public ConstantValueLulcGeoRasterNoDataPolicy(byte nodataValue)
        {
            _nodataValue = nodataValue;
        }

        byte IGeoRasterNoDataPolicy<byte>.ValueForNoData(byte value, IWgs84Point pt, IGeoRasterSource<byte> source)
        {
            Count++;
            return _nodataValue;
        }

        #region IGeoRasterNoDataPolicy<byte> Members

        /// <summary>
        /// Both overloads ignore their arguments and share one Count, so the tally covers generic
        /// and elevation-source callers alike.
        /// </summary>
        public byte ValueForNoData(byte value, IWgs84Point pt, IElevationSource source)
        {
            Count++;
            return _nodataValue;
        }

        #endregion

        public int Count { get; private set; }

        public void ResetCount()
        {
            Count = 0;
        }
    }
}
