/*
 * Looks up elevation from the single cell containing a fractional pixel position, found by
 * flooring, and reports FullySatisfied only when that cell holds data.
 */
using System;
using NLog;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Geo
{
    public class ElevationTruncatedPointInterpolator: IRasterInterpolator<double, float>
    {
        public ElevationTruncatedPointInterpolator()
        {
            ResetState();
        }

        #region IRasterInterpolator<double,float> Members

        public RasterInterpolationStatus Status { get; private set; }
        public double InterpolatedValue { get; private set; }

        public double Interpolate(IRasterInterpolationPointSource<float> pointSource, double px, double py)
        {
            // Floor, not rounding: 2.9 gives index 2, and −0.5 gives −1 since no range check runs
            // first.
            var ix = (int)Math.Floor(px);
            var iy = (int)Math.Floor(py);

            // As with closest point, a failed or no-data read keeps the previous Status and value;
            // reset first to detect missing data, which then returns the source's no-data value.
            var value = pointSource.NoDataValue;
            // The 1E-8 test treats a value equal to the no-data value as missing even when the
            // read itself succeeded.
            if (pointSource.PointValue(ix, iy, 0, 0, ref value)  && Math.Abs(pointSource.NoDataValue - value) > 1E-8 )
            {
                Status = RasterInterpolationStatus.FullySatisfied;
                InterpolatedValue = value;
            }

            return Status == RasterInterpolationStatus.NoData ? pointSource.NoDataValue : InterpolatedValue;
        }

        #endregion

        /// <summary>
        /// Returns a new instance reset by its constructor; no state from this one carries over.
        /// </summary>
        public IRasterInterpolator<double, float> Clone()
        {
            var ci = new ElevationTruncatedPointInterpolator();
            return ci;
        }

        public void ResetState()
        {
            Status = RasterInterpolationStatus.NoData;
            InterpolatedValue = double.MinValue;
        }
    }
}
