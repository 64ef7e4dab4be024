/*
 * Estimates elevation at a fractional pixel from the four cells around the rounded position:
 * bilinear when all hold data, otherwise the cell on the point's side or the mean of the valid
 * ones, with Status telling which.
 */
using System;
using NLog;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Geo
{
    public class ElevationFccInterpolator: IRasterInterpolator<double, float>
    {
        #region IRasterInterpolator<double,float> Members

        public RasterInterpolationStatus Status { get; private set; }
        public double InterpolatedValue { get; private set; }

        public double Interpolate(IRasterInterpolationPointSource<float> pointSource, double px, double py)
        {
            if (px < 0) throw new ArgumentOutOfRangeException("px", "pixel must be >= 0");
            if (py < 0) throw new ArgumentOutOfRangeException("py", "line must be >= 0");

            // Default Math.Round rounds halves to even, so 2.5 gives 2; neighbours are then read
            // at offsets −1 and 0 on each axis.
            var ix = (int)Math.Round(px);
            var iy = (int)Math.Round(py);

            double interpValue = pointSource.NoDataValue;
            _bx0y0 = pointSource.PointValue(ix, iy, -1, -1, ref _x0y0);
            _bx0y1 = pointSource.PointValue(ix, iy, -1, 0, ref _x0y1);
            _bx1y0 = pointSource.PointValue(ix, iy, 0, -1, ref _x1y0);
            _bx1y1 = pointSource.PointValue(ix, iy, 0, 0, ref _x1y1);

            // A cell counts only if the read succeeded and its value is more than 1E-8 from the
            // source's no-data value.
            _bx0y0 = _bx0y0 && Math.Abs(pointSource.NoDataValue - _x0y0) > 1E-8;
            _bx0y1 = _bx0y1 && Math.Abs(pointSource.NoDataValue - _x0y1) > 1E-8;
            _bx1y0 = _bx1y0 && Math.Abs(pointSource.NoDataValue - _x1y0) > 1E-8;
            _bx1y1 = _bx1y1 && Math.Abs(pointSource.NoDataValue - _x1y1) > 1E-8;

            // if all of the points are SET
            if (_bx0y0 && _bx0y1 && _bx1y0 && _bx1y1)
            {
                // Weights px − (ix − 0.5) and py − (iy − 0.5) run 0 to 1 across the rounded point.
                // Example: px 3.2, py 5.7 give ix 3, iy 6 and weights 0.7, 0.2; cells 10, 20 (y0
                // row) and 30, 40 (y1 row) blend to 17 and 37, then 21.
                var r2 = (float)(_x0y0 + (_x1y0 - _x0y0) * (px - (ix - 0.5)));
                var r3 = (float)(_x0y1 + (_x1y1 - _x0y1) * (px - (ix - 0.5)));
                var r4 = (float)(r2 + (r3 - r2) * (py - (iy - 0.5)));
                interpValue = r4;
                Status = RasterInterpolationStatus.FullySatisfied;
            }
            else if ( _bx0y0 || _bx0y1 || _bx1y0 || _bx1y1) // if any of the points are set
            {
                // Only this first test admits equality, so a point lying exactly on a corner line
                // in another quadrant falls through to the average.
                if ( _bx0y0 && px <= ix && py <= iy )
                {
                    interpValue = _x0y0;
                }
                else if ( _bx0y1 && px < ix && py > iy)
                {
                    interpValue = _x0y1;
                }
                else if ( _bx1y0 && px > ix && py < iy)
                {
                    interpValue = _x1y0;
                }
                else if ( _bx1y1 && px > ix && py > iy)
                {
                    interpValue = _x1y1;
                }
                else
                {
                    // count is at least one, since this branch needs a valid cell, so the division
                    // never sees zero.
                    var count = 0;
                    interpValue = 0.0;
                    if (_bx0y0)
                    {
                        interpValue += _x0y0;
                        count++;
                    }
                    if (_bx1y0)
                    {
                        interpValue += _x1y0;
                        count++;
                    }
                    if (_bx0y1)
                    {
                        interpValue += _x0y1;
                        count++;
                    }
                    if (_bx1y1)
                    {
                        interpValue += _x1y1;
                        count++;
                    }

                    interpValue /= count;
                }

                Status = RasterInterpolationStatus.Degraded;                
            }

            // With no valid cell the no-data value is stored and returned, but Status keeps its
            // previous value from the last call or ResetState.
            InterpolatedValue = interpValue;
            return interpValue;
        }

        #endregion

        private float _x0y0;
        private float _x0y1;
        private float _x1y0;
        private float _x1y1;

        private bool _bx0y0;
        private bool _bx0y1;
        private bool _bx1y0;
        private bool _bx1y1;

        /// <summary>
        /// Returns a new instance; nothing is copied and no constructor calls ResetState.
        /// </summary>
        public IRasterInterpolator<double, float> Clone()
        {
            var ci = new ElevationFccInterpolator();
            return ci;
        }

        public void ResetState()
        {
            Status = RasterInterpolationStatus.NoData;
            InterpolatedValue = double.MinValue;
            _bx0y0 = _bx0y1 = _bx1y0 = _bx1y1 = false;
        }
    }
}
