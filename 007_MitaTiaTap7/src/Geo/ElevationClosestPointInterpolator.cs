using System;
using NLog;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Takes the single raster cell nearest to the pixel position, with .5 rounding away from zero
    /// (2.5 becomes 3).
    /// </summary>
    public class ElevationClosestPointInterpolator: IRasterInterpolator<double, float>
    {
        public ElevationClosestPointInterpolator()
        {
            ResetState();
        }

        #region IRasterInterpolator<double,float> Members

        public RasterInterpolationStatus Status { get; private set; }
        public double InterpolatedValue { get; private set; }

        public double Interpolate(IRasterInterpolationPointSource<float> pointSource, double px, double py)
        {
            var ix = (int) Math.Round(px, MidpointRounding.AwayFromZero);
            var iy = (int) Math.Round(py, MidpointRounding.AwayFromZero);

            // A no-data cell, or a failed read, leaves Status and InterpolatedValue unchanged from
            // the last call or reset, so callers should call ResetState between points; while Status
            // is NoData the source's no-data value is returned, which the source's IsNoData knows.
            var value = pointSource.NoDataValue;
            if(pointSource.PointValue(ix, iy, 0, 0, ref value ) &&
                Math.Abs(pointSource.NoDataValue - value ) > 1E-8 )
            {
                Status = RasterInterpolationStatus.FullySatisfied;
                InterpolatedValue = value;
            }

            return Status == RasterInterpolationStatus.NoData ? pointSource.NoDataValue : InterpolatedValue;
        }

        #endregion

        public IRasterInterpolator<double, float> Clone()
        {
            var ci = new ElevationClosestPointInterpolator();
            return ci;
        }

        public void ResetState()
        {
            Status = RasterInterpolationStatus.NoData;
            // double.MinValue marks "no value" until a successful read.
            InterpolatedValue = double.MinValue;
        }
    }
}
