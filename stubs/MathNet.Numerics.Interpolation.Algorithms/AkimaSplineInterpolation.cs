// Stand-in for MathNet.Numerics.Interpolation.Algorithms.AkimaSplineInterpolation, the Akima
// spline of MathNet.Numerics 2 that the Okumura curve tables use, handed on to
// MathNet.Numerics 5's CubicSpline.InterpolateAkima (which needs at least 5 points).
using System.Collections.Generic;

namespace MathNet.Numerics.Interpolation.Algorithms
{
    public class AkimaSplineInterpolation
    {
        private readonly CubicSpline _spline;

        /// <summary>The spline through the points (samplePoints[i], sampleValues[i]), in any order.</summary>
        public AkimaSplineInterpolation(IList<double> samplePoints, IList<double> sampleValues)
        {
            _spline = CubicSpline.InterpolateAkima(samplePoints, sampleValues);
        }

        /// <summary>The value at t; outside the points the end pieces carry on.</summary>
        public double Interpolate(double t)
        {
            return _spline.Interpolate(t);
        }
    }
}
