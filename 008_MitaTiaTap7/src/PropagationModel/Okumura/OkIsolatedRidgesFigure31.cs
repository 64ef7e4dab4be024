/*
 * Estimates an isolated-ridge dB term from a terrain profile. Among interior points within 10 km
 * of the study point, it finds the one rising furthest above a line from the transmitter height at
 * the path start to the receive site elevation at the study point. If that point also stands above
 * the running average of heights, two Figure31 curves are blended and scaled by the root of its
 * excess height. Otherwise the result is 0.
 */
using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Math;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    internal static class OkIsolatedRidgesFigure31
    {
        private static readonly Figure31 Fig31;

        static OkIsolatedRidgesFigure31()
        {
            Fig31 = new Figure31();
        }

        public static double Interpolate_dB(int numPathPointsToUse, IWgs84ConstantAzimuthPathBasic path, IList<double> adjHgt, double studyPointDistance_km, double txHeightMsl_m, double rxSiteElevation_m)
        {
            double tmpSum = 0;
            int tmpCount = 0;

            // find point of maximum obstruction
            double h = 88888; // well above any earth curve correction and height differences
            double hn = 0;
            double d1 = 0;
            double d2 = 0;
            int index2 = 0;
            double distToPoint = 0;

            // The loop skips the first and last points. With two or fewer points it does nothing,
            // and 0 is returned.
            for (int i = 1; i < numPathPointsToUse - 1; i++)
            {
                tmpSum += adjHgt[i];
                tmpCount++;

                // Distance in km from the path start. For example, i of 25 with a 100 m step gives
                // 2.5 km.
                distToPoint = i * path.Step_m/1000;
                double distFromViolationPointToRxEnd_km = studyPointDistance_km - distToPoint;

                // only take within 10 km of the rx end
                if (distFromViolationPointToRxEnd_km <= 10)
                {
                    //Estimate line based on real data point heights and RX and TX heights
                    double estDistFromGroundAtMaximumObstructionPoint = txHeightMsl_m - distToPoint * (txHeightMsl_m - rxSiteElevation_m) / studyPointDistance_km;

                    double tmpObstruction =
                        estDistFromGroundAtMaximumObstructionPoint - adjHgt[i];
                    if (tmpObstruction < 0)
                    {
                        // negative means obstruction is above estimated line
                        if (tmpObstruction < h)
                        {
                            h = tmpObstruction;
                            hn = tmpSum / tmpCount; // moving average of terrain height
                            d1 = distFromViolationPointToRxEnd_km;
                            index2 = i;
                            d2 = distToPoint;
                        }
                    }
                }


            }

            double h2 = 0;
            // h becomes negative only when some point broke the line, so h <= 0 works as a found
            // flag. hn is the average of adjHgt[1..index2], and the second test keeps hf positive
            // for the square root.
            if ((h <= 0) && (adjHgt[index2] > hn))
            {
                double rSoughtD1 = System.Math.Min(d2, Fig31.D1List[Fig31.D1List.Length - 1]);
                rSoughtD1 = System.Math.Max(rSoughtD1, Fig31.D1List[0]);

                int lookupIndex = Fig31.LookupCurveIndex(rSoughtD1);
                // The next curve up is held at the last index, so at the top of the range X1 and
                // X2 are the same entry.
                int index2d = System.Math.Min(lookupIndex + 1, Fig31.D1List.Length - 1);

                double X1 = Fig31.D1List[lookupIndex];
                double X2 = Fig31.D1List[index2d];
                InterpolatableTable curveSearchForX1 = Fig31.CurveTable[X1];
                InterpolatableTable curveSearchForX2 = Fig31.CurveTable[X2];

                double Terrain_dB1 = curveSearchForX1.LinearInterpolate(d1);
                double Terrain_dB2 = curveSearchForX2.LinearInterpolate(d1);
                h2 = LinearInterpolator.Interpolate(X1, Terrain_dB1, X2, Terrain_dB2, d2);

                double hf = (adjHgt[index2] - hn);
                // For example, a point 100 m above the average gives 0.07*10 = 0.7 times the
                // interpolated curve value.
                h2 = 0.07 * System.Math.Sqrt(hf) * h2;
            }
            return h2;
        }
    }
}
