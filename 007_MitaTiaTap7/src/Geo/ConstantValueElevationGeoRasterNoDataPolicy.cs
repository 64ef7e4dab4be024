/*
 * Replaces every no-data raster read with one fixed elevation, 0.0 by default, and counts the
 * replacements until ResetCount clears the tally.
 */
namespace MitaTia.Tap7.Geo
{
    public class ConstantValueElevationGeoRasterNoDataPolicy : IGeoRasterNoDataPolicy<double>
    {
        private readonly double _nodataValue;

        public ConstantValueElevationGeoRasterNoDataPolicy()
            :this(0.0)
        {
            // Empty
        }

        public ConstantValueElevationGeoRasterNoDataPolicy(double nodataValue)
        {
            _nodataValue = nodataValue;
        }

        /// <summary>
        /// Reached only through the interface type; like the public overload it ignores value,
        /// point and source and adds to the same Count.
        /// </summary>
        double IGeoRasterNoDataPolicy<double>.ValueForNoData(double value, IWgs84Point pt, IGeoRasterSource<double> source)
        {
            Count++;
            return _nodataValue;
        }

        #region IGeoRasterNoDataPolicy<double> Members

        public double ValueForNoData(double value, IWgs84Point pt, IElevationSource source)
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
