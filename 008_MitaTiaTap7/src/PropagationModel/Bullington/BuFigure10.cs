using System.Collections.Generic;
using MathNet.Numerics;
using MitaTia.Tap7.Common.Collections;

namespace MitaTia.Tap7.PropagationModel.Bullington
{
	/// <summary>
	/// Fresnel clearance ratio to dB loss table; 0.5 or more gives 0 dB, lower ratios give
	/// increasingly negative values.
	/// </summary>
	internal static class BuFigure10
	{
		static readonly InterpolatableTable Fig10;
		static readonly MathNet.Numerics.Interpolation.Algorithms.AkimaSplineInterpolation Akima;

		static BuFigure10()
		{
			SortedDictionary<double, double> data = new SortedDictionary<double, double>();
			//stores the FresnelZone clearance value in dB loss
			//y = 0, when: x = .5
			//y = -6, when: x = 0
			//y = -12, when: x = -.5
			//y = -17, when: x = -1
			//y = -19, when: x = -1.5
			//y = -22, when: x = -2
			//y = -24, when: x = -2.5
			//Given algorithm desc, it uses:
			//y = 4(x+2) - 22, when: x < -2.5
			data[-2.5] = -24;
			data[-2.0] = -22;
			data[-1.5] = -19;
			data[-1.0] = -17;
			data[-0.5] = -12;
			data[0] = -6;
			data[0.5] = 0;
			Fig10 = new InterpolatableTable(data);

			// Must match the dictionary above point for point, because the range checks use Fig10
			// while values come from Akima.
			double[] xValues = new[] {-2.5, -2.0, -1.5, -1.0, -0.5, 0, 0.5};
			double[] yValues = new double[] {-24, -22, -19, -17, -12, -6, 0};
			Akima = new MathNet.Numerics.Interpolation.Algorithms.AkimaSplineInterpolation(xValues, yValues);
		}

		public static double Interpolate_dB(double fresnelRatio)
		{
			double retval;
			// Below -2.5 the line continues linearly: at -3 it gives 4(-1)-22 = -26 dB, and at
			// -2.5 it gives -24, meeting the table.
			if (fresnelRatio < Fig10.Key(0))
			{
				retval = (4*(fresnelRatio + 2) - 22);
			}
			else if (fresnelRatio > Fig10.LastKey)
			{
				// Ratios above 0.5 are clamped to the last value, 0 dB.
				retval = Fig10.LastValue;
			}
			else
			{
				retval = Akima.Interpolate(fresnelRatio);
			}

			return retval;
		}
	}
}
