/*
 * Computes the rounded obstacle path loss in dB for one terrain profile. RoundedObstacle first
 * quantizes heights in steps of ObstacleResolution_m and takes local peaks as candidates. A hull
 * walk from the first sample then keeps the peaks that limit the path, and candidates that make
 * too long a detour are dropped. For each remaining peak it estimates a rounding size and sums
 * per-obstacle diffraction losses. It also computes a scatter loss from the horizon angles at both
 * ends and combines the two losses according to LossMode, capped at 200 dB. The class has no
 * fields, so all working data lives in locals of each call.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    using System;
    using System.Collections.Generic;

    using Geo;
    using Infrastructure.Antenna;
    using Infrastructure.Transmitter;
    using RF;

    using static System.Math;

    /// <summary>
    /// RoPropagationModel keeps one instance of this class per thread and calls RoundedObstacle
    /// from Evaluate.
    /// </summary>
    internal sealed class Ro_Impl
    {
        #region Init

        /// <summary>
        /// Initializes the specified parameters.
        /// <para>This function MUST be called before any calls to RoundedObstacle.</para>
        /// </summary>
        /// <param name="txFrequency_MHz">Frequency in MHz.</param>
        public void InitializeForPath(IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz)
        {
        }

        #endregion

        #region Impl

        /// <summary>
        /// Returns the rounded obstacle propagation loss based on the parameters, tx, and path.
        /// </summary>
        /// <param name="rxAntennaHeightAgl_m">The rxAntennaHeightAgl_m.</param>
        /// <param name="path">Terrain path profile (PtP)</param>
        /// <param name="studyPointDistance_m">Study point distance, in meters</param>
        public double RoundedObstacle(IRoPropagationModelParameters modelParameters, ITransmitter tx, IAntennaInstallation txAi, double rxAntennaHeightAgl_m, IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m)
        {
            // ##########################################################
            //
            // Start #1 Including Rounded Obstacle Analysis
            //
            // ##########################################################
            #region PropModel calculation

            if (numPathPointsToUse < 3)
            {
                // With fewer than three points there is no sample between the ends, so no obstacle
                // can exist and zero loss is returned.
                return 0;
            }

            double txAntennaHeightMsl_m = txAi.HeightMsl_m;
            // BendUp is called with 0 as its first argument; earth curvature is handled separately
            // below, through delH and the effective earth radius.
            IList<double> bendUp = Refraction.BendUp(0, path, numPathPointsToUse, studyPointDistance_m);
            var bendUpAdjusted = new List<double>(bendUp);
            // The copy swaps in the antenna heights above sea level at both ends, so the hull and
            // loss geometry start and end at the antennas. Meanwhile bendUp keeps the bare terrain
            // for peak detection and rounding.
            bendUpAdjusted[0] = txAntennaHeightMsl_m;

            var rxAntennaHeightMsl_m = bendUp[numPathPointsToUse - 1] + rxAntennaHeightAgl_m;
            bendUpAdjusted[numPathPointsToUse - 1] = rxAntennaHeightMsl_m;

            var maxofb = double.MinValue;
            foreach (double bo in bendUp)
            {
                maxofb = Max(maxofb, bo);
            }
            
            // Floor plus one puts the reference strictly above every terrain height, so each
            // quantized level computed below is zero or negative.
            maxofb = Floor(maxofb) + 1.0;
            // the adjusted bendup is na so create na var q
            // create pathPoints vars
            var pathPoints = new int[path.Path.Count]; // na - maybe
            var pathPQ = new int[path.Path.Count]; // na - maybe
            var pathPointToUse = new double[path.Path.Count]; // na - maybe
            var pathPointsLoss = new double[path.Path.Count]; // na - maybe acutal losses

            for (int i = 0; i < numPathPointsToUse; i++)
            {
                // The level is minus the number of whole resolution steps below the reference, so
                // higher ground gives a larger level. Example: with reference 101 m and step 1.524
                // m, terrain at 95 m gives 3.94, floor 3, level -3; terrain at 100.5 m gives level
                // 0.
                var val = (int)-Floor((maxofb - bendUp[i]) / modelParameters.ObstacleResolution_m);
                pathPQ[i] = val;
            }

            // now we have some index problems to try and figure out
            // but essentially heres what we are doing:
            // iterating over each point start with first
            // advance one
            // if effective height at 2 < effective height at 1 then
            // compare effective height of 2 to 3 and continue until descending changes to ascending
            // process is repeated until the whole thing is flat
            // we get minimums
            // from these minimum points we locate actual obstacles
            // between the min points and looking to see if the path makes a big enough "bump" to count
            // as an obstacle
            // effective earth radius must be > 1 for this approach to work

            var lastVal = pathPQ[0];
            // index remembers the latest sample where the level rose, and started marks a rise
            // that is waiting for a fall.
            var index = 0;
            var started = false;
            pathPoints[0] = 0;
            var iPath = 1;

            for (int i = 0; i < numPathPointsToUse; i++)
            {
                if (pathPQ[i] > lastVal)
                {
                    started = true;
                    index = i;
                }
                else if ((pathPQ[i] < lastVal) && started)
                {
                    // A fall after a rise closes a peak, placed at the middle of the span between
                    // the last rise and the fall. Example: levels -3,-2,-2,-2,-3 rise at 1 and
                    // fall at 4, giving (4 + 1 - 1) / 2 = 2.
                    pathPoints[iPath] = (i + index - 1) / 2;
                    iPath++;
                    started = false;
                }

                lastVal = pathPQ[i];
            }
            // After this increment iPath counts all entries: the start, each peak found, and the
            // end sample stored next.
            iPath++;

            pathPoints[iPath - 1] = numPathPointsToUse - 1;
            // numPathPoint is the index of the last entry, and numPathPoint1Less equals the number
            // of interior entries. Both shrink when entries are pruned below.
            var numPathPoint = iPath - 1;
            var numPathPoint1Less = numPathPoint - 1;

            var maxEH = 0.0; // eff ht
            var point = 0;
            var j = 0;
            var PPpoints = new int[iPath]; // number of path points to use

            double delH;
            if (modelParameters.EffectiveCurvature > double.Epsilon)
            {
                // delH turns a squared distance in km into a height drop that lowers far points
                // for curvature. A curvature of zero or less sets it to 0, so no drop is applied.
                delH = 0.157 / (2.0 * modelParameters.EffectiveCurvature);
            }
            else
            {
                delH = 0.0;
            }

            PPpoints[0] = 0;
            var iPPPoints = 1;
            // Hull walk: from entry j, pick the later entry reached at the steepest
            // curvature-corrected slope, record it in PPpoints and continue from there. The walk
            // stops once it reaches the last entry. Strict comparison keeps the nearer entry when
            // two slopes tie.
            while (j < numPathPoint)
            {
                var Larger = double.NegativeInfinity;

                for (int i = j; i < numPathPoint; i++)
                {
                    var dist = (path.Path[pathPoints[i + 1]].Distance_m -
                                path.Path[pathPoints[j]].Distance_m) / 1000;
                    var ratio = ((bendUpAdjusted[pathPoints[i + 1]] - bendUpAdjusted[pathPoints[j]]) - (dist * dist) * delH) / dist;
                    if (ratio > Larger)
                    {
                        Larger = ratio;
                        point = i + 1;
                    }
                }

                j = point;
                PPpoints[iPPPoints] = j;
                iPPPoints++;
            }

            // Pruning: within each hull segment that spans intermediate entries, an entry is
            // deleted from pathPoints if the two-leg path through it is at least the direct
            // segment length plus 26.4 / frequency.
            for (int i = 0; i < iPPPoints - 1; i++)
            {
                if (PPpoints[i + 1] - PPpoints[i] > 1)
                {
                    // this geometric mess of color coded variables is
                    // essentially the old remove extra protection path calc
                    // in red is 1524*1.455341 effective height, distance between all points and chord
                    double bground2 = bendUpAdjusted[pathPoints[PPpoints[i + 1]]]; //  red
                    double bground1 = bendUpAdjusted[pathPoints[PPpoints[i]]]; //  red
                    double hor1 = path.Path[pathPoints[PPpoints[i + 1]]].Distance_m -
                                  path.Path[pathPoints[PPpoints[i]]].Distance_m; //  red
                    double horkm1 = hor1 / 1000;
                    // The far end is lowered by the curvature term, so the segment is measured on
                    // the same corrected scale as the intermediate points.
                    double bground1chord = bground2 - horkm1 * horkm1 * delH;
                    double bgrnddif1 = bground1chord - bground1;
                    double repro = Sqrt(bgrnddif1 * bgrnddif1 + hor1 * hor1);
                    double prop = repro + 26.4 / tx.TxFrequency_MHz;
                    for (j = PPpoints[i]; j < PPpoints[i + 1] - 1; j++)
                    {
                        double dif = path.Path[pathPoints[j + 1]].Distance_m -
                                     path.Path[pathPoints[PPpoints[i]]].Distance_m;
                        double difkm = dif / 1000;
                        double hor2 = path.Path[pathPoints[PPpoints[i + 1]]].Distance_m -
                                      path.Path[pathPoints[j + 1]].Distance_m;
                        double ground = bendUpAdjusted[pathPoints[j + 1]] - difkm * difkm * delH;
                        double bgrnddif2 = bground1 - ground;
                        double bgrnddif3 = bground1chord - ground;
                        double repro2 = Sqrt(bgrnddif2 * bgrnddif2 + dif * dif) +
                                        Sqrt(bgrnddif3 * bgrnddif3 + hor2 * hor2);
                        if (repro2 >= prop)
                        {
                            // Deleting shifts later entries left, pulls each later PPpoints index
                            // back by one and decrements the counts. j is stepped back so the
                            // entry that shifted into this slot is tested too.
                            for (int ii = j + 1; ii < iPath - 1; ii++)
                            {
                                pathPoints[ii] = pathPoints[ii + 1];
                            }

                            for (int ii = i + 1; ii < iPPPoints; ii++)
                            {
                                PPpoints[ii] -= 1;
                            }

                            iPath--;
                            numPathPoint--;
                            numPathPoint1Less -= 1;
                            j = j - 1;
                        }
                    }
                }
            }

            // now we have to analyze each rounded obstacle with the surrouding points
            // to come up with the geometry of the obstacle ie width, etc
            for (int i = 0; i < iPath; i++)
            {
                // Rounding estimate per entry: each lower neighbor within two samples yields h /
                // sin(2·atan(v / h)) = (h² + v²) / (2v). That is the radius of a circle topped at
                // the peak and passing through the neighbor. Example: v = 2 m and h = 30 m give
                // 904 / 4 = 226 m.
                var horizdist = 0.0;
                var count = 0;
                var j2 = 2;
                var pointAccess1 = Max(pathPoints[i] - j2, 0);
                var pointAccess2 = Min(pathPoints[i] + j2, numPathPointsToUse - 1);
                for (int i1 = pointAccess1; i1 <= pointAccess2; i1++)
                {
                    if (i1 != pathPoints[i])
                    {
                        var verDist = bendUp[pathPoints[i]] - bendUp[i1];
                        // Only neighbors below the peak count, and zero horizontal spacing is
                        // skipped, so no term divides by zero.
                        if (verDist > 0.0)
                        {
                            var horLen = Abs(path.Path[i1].Distance_m - path.Path[pathPoints[i]].Distance_m);
                            if (horLen > double.Epsilon)
                            {
                                horizdist = horizdist + (horLen / Sin(2 * Atan(verDist / horLen)));
                                count++;
                            }
                        }
                    }
                }

                if (count > 0)
                {
                    horizdist /= count;
                    // The averaged radius is capped, and the stored value is the radius divided by
                    // 5; for example, 226 m becomes 45.2.
                    if (horizdist > 1524.0)
                    {
                        horizdist = 1524.305;
                    }

                    pathPointToUse[i] = horizdist / 5;
                }
                else
                {
                    // With no lower neighbor within two samples, the window widens from 3 up to 10
                    // samples, testing only the two edge samples, and stops at the first width
                    // that yields a value.
                    j2++;
                    while ((count == 0) && (j2 <= 10))
                    {
                        pointAccess1 = Max(pathPoints[i] - j2, 0);
                        pointAccess2 = Min(pathPoints[i] + j2, numPathPointsToUse - 1);
                        var verDist = bendUp[pathPoints[i]] - bendUp[pointAccess2];
                        var verDist2 = bendUp[pathPoints[i]] - bendUp[pointAccess1];
                        double horLen;
                        if (verDist > 0.0)
                        {
                            horLen = Abs(path.Path[pointAccess2].Distance_m - path.Path[pathPoints[i]].Distance_m);
                            if (horLen > double.Epsilon)
                            {
                                horizdist = horLen / Sin(2 * Atan(verDist / horLen));
                                count++;
                            }
                        }

                        if (verDist2 > 0.0)
                        {
                            horLen = Abs(path.Path[pointAccess1].Distance_m - path.Path[pathPoints[i]].Distance_m);
                            if (horLen > double.Epsilon)
                            {
                                horizdist = horizdist + (horLen / Sin(2 * Atan(verDist2 / horLen)));
                                count++;
                            }
                        }

                        if (count > 0)
                        {
                            horizdist /= count;
                            if (horizdist > 1524.0)
                            {
                                horizdist = 1524.305;
                            }

                            pathPointToUse[i] = horizdist / 5;
                        }

                        j2++;
                        if ((j2 > 10) && (count == 0))
                        {
                            // If even ten samples find no lower neighbor, the entry gets the fixed
                            // value 8888.
                            pathPointToUse[i] = 8888;
                        }
                    }
                }
            }

            // With no interior entry left after pruning, zero loss is returned before any scatter
            // term is computed.
            if (numPathPoint1Less < 1)
            {
                return 0;
            }

            #endregion

            // ##########################################################
            //
            // Finished #1
            // Started #2 Including Rounded Obstacle Analysis
            //
            // ##########################################################

            #region PropModel #2 calculation

            // some necessary variables
            var slopeOfFirstOb = 0.0;
            var slopeOfLastOb = 0.0;
            // Effective earth radius in km; for example, a curvature of 4/3 gives 6371.009 * 4 / 3
            // ≈ 8494.7 km.
            double effectiveEarthRadius_km = modelParameters.EffectiveCurvature * 6371009.0 / 1000.0;
            var j1 = 0;
            // Each pass treats entry j1 + 1 as an obstacle between neighbors j1 and j1 + 2, with
            // heights and distances in km.
            while (j1 < numPathPoint1Less)
            {
                var x1 = bendUpAdjusted[pathPoints[j1]] / 1000.0;
                var x2 = bendUpAdjusted[pathPoints[j1 + 1]] / 1000.0;
                var x3 = bendUpAdjusted[pathPoints[j1 + 2]] / 1000.0;
                var d1 = (path.Path[pathPoints[j1 + 1]].Distance_m - path.Path[pathPoints[j1]].Distance_m) / 1000.0; // the distance in yellow
                var d2 = (path.Path[pathPoints[j1 + 2]].Distance_m - path.Path[pathPoints[j1 + 1]].Distance_m) / 1000.0;
                // Comes from the rounding value stored for the entry, scaled to km.
                var trueHeightOfObstacle = pathPointToUse[j1 + 1] / 1000.0;

                // rt21 and rt32 are the curvature-corrected slopes from each neighbor up to the
                // obstacle. The first pass's rt21 and the last pass's rt32 become the endpoint
                // horizon slopes, and they are set even when the obstacle is then skipped.
                var rt21 = (x2 - x1) / d1 - d1 / (2.0 * effectiveEarthRadius_km);
                if (j1 == 0)
                {
                    slopeOfFirstOb = rt21;
                }

                var rt32 = (x2 - x3) / d2 - d2 / (2.0 * effectiveEarthRadius_km);
                slopeOfLastOb = rt32;
                // Bending angle over the obstacle in radians. A positive angle is enlarged by a
                // term that grows with the rounding value.
                var theta = (d1 + d2) / effectiveEarthRadius_km + rt21 + rt32;
                if (theta > 0.0)
                {
                    theta = theta + trueHeightOfObstacle * theta * theta / 8.0 * (1.0 / d1 + 1.0 / d2);
                }

                var d1True = d1 - trueHeightOfObstacle * theta / 2.0;
                var d2True = d2 - trueHeightOfObstacle * theta / 2.0;

                // If the rounding value pushes either corrected distance to zero or below, the
                // obstacle is skipped and adds no loss.
                if ((d1True <= 0) || (d2True <= 0))
                {
                    j1++;
                    continue;
                }

                // Knife-edge parameter. The loss uses a log form from 2.4 up and a quadratic below
                // it. Example: nu = 1 gives 6.02 + 9.11 - 1.27 = 13.86 dB, and nu = 10 gives
                // 32.953 dB.
                var nuOneKnife = 2.583 * theta * Sqrt(tx.TxFrequency_MHz * d1True * d2True / (d1 + d2));
                double lossOneKnife;
                if (nuOneKnife >= 2.4)
                {
                    lossOneKnife = 12.953 + 20.0 * Log10(nuOneKnife);
                }
                else
                {
                    lossOneKnife = 6.02 + 9.11 * nuOneKnife - 1.27 * nuOneKnife * nuOneKnife;
                }

                var eta = 0.676 * Pow(trueHeightOfObstacle, 1.0 / 3.0) * Pow(tx.TxFrequency_MHz, -1.0 / 6.0) *
                          Sqrt((d1 + d2) / (d1 * d2));
                // lossRound adds a term for the obstacle's rounding. lossParam adds a three-piece
                // term split at parameter values 3 and 5.
                var lossRound = 5.86 + 6.49 * eta * (1.0 + 0.229 * eta * eta) + 1.46 * eta * eta;
                var parameter = 1.746 * theta * Pow(tx.TxFrequency_MHz * trueHeightOfObstacle, 1.0 / 3.0);
                double lossParam;
                if (parameter < 3.0)
                {
                    lossParam = 11.45 * parameter + 2.19 * parameter * parameter - 0.206 * parameter * parameter * parameter - 6.02;
                }
                else if ((parameter >= 3.0) && (parameter < 5.0))
                {
                    lossParam = 13.47 * parameter + 1.058 * parameter * parameter - 0.048 * parameter * parameter * parameter - 6.02;
                }
                else
                {
                    lossParam = 20.0 * parameter - 18.2;
                }

                // Each obstacle's combined loss is floored at 0 before it is added, so no obstacle
                // lowers the diffraction total in maxEH.
                pathPointsLoss[j1] = Max(0, lossOneKnife + lossRound + lossParam);
                maxEH += pathPointsLoss[j1];
                j1++;
            }

            var totalDist = studyPointDistance_m / 1000.0;
            // With at least two interior obstacles, each interior entry from the second on is
            // tested as a horizon. Its curvature-corrected elevation angle from each antenna
            // replaces the endpoint slope when larger. sum1 is the distance from the start, and
            // sum2 is the rest of the study distance.
            if (iPath > 3)
            {
                var sum1 = (path.Path[pathPoints[1]].Distance_m - path.Path[pathPoints[0]].Distance_m) / 1000.0;
                var sum2 = totalDist - sum1;
                // find effective height of tx and rx
                for (int i = 2; i < numPathPoint; i++)
                {
                    sum1 = sum1 + ((path.Path[pathPoints[i]].Distance_m - path.Path[pathPoints[i - 1]].Distance_m) / 1000.0);
                    sum2 = totalDist - sum1;

                    // scatter effective height
                    //
                    // For ducting or ocean paths average terrain is not
                    // so appropriate - instead use height, above an 
                    // effecive 4/3rds earth radius path, where 
                    // maximum excess path length from direct (knife path)
                    // occurs 

                    // transmitter
                    var topo = (bendUpAdjusted[pathPoints[i]] - txAntennaHeightMsl_m) / 1000.0;  // bb in minus
                    var htTx = topo / sum1 - sum1 / 2.0 / effectiveEarthRadius_km;        // tt in minus
                    if (htTx > slopeOfFirstOb)
                    {
                        slopeOfFirstOb = htTx;
                    }

                    // receiver
                    topo = (bendUpAdjusted[pathPoints[i]] - rxAntennaHeightMsl_m) / 1000.0;     // bb in minus
                    htTx = topo / sum2 - sum2 / 2.0 / effectiveEarthRadius_km;            // tt in minus
                    if (htTx > slopeOfLastOb)
                    {
                        slopeOfLastOb = htTx;
                    }
                }
            }

            // Scatter angle in radians, built from the total distance and both horizon slopes;
            // scatterModFactor is limited to 15.
            var scatterAveHt = totalDist / effectiveEarthRadius_km + slopeOfFirstOb + slopeOfLastOb;
            var scatterModFactor = (1.0 / txAntennaHeightMsl_m + 1.0 / rxAntennaHeightMsl_m) /
                                   (scatterAveHt * tx.TxFrequency_MHz * Abs(0.007 - 0.058 * scatterAveHt));
            if (scatterModFactor > 15.0)
            {
                scatterModFactor = 15.0;
            }

            // varTheta, the angle times the distance in km, selects one of three formula ranges. A
            // value of zero or less sets the fixed loss 10000, which the mode checks below detect
            // through their > 9999 tests.
            var varTheta = scatterAveHt * totalDist;
            double scatterLossNoDist;
            if (modelParameters.EffectiveCurvature > 1.0)
            {
                // The distance-independent term uses EffectiveCurvature only when it exceeds 1;
                // otherwise a fixed constant is used.
                scatterLossNoDist = 179.3 * Log(21.429336762027216 * (1.0 - 1.0 / modelParameters.EffectiveCurvature));
            }
            else
            {
                scatterLossNoDist = 179.3 * Log(0.002142719404262651);
            }

            var lossScatter = scatterModFactor + 10.0 * Log10(tx.TxFrequency_MHz * Pow(scatterAveHt, 4.0)) - 0.1 * (scatterLossNoDist - 301.0) * Exp(-varTheta / 40.0);
            var scatterLoss = 0.0;
            if (varTheta <= 0.0)
            {
                scatterLoss = 10000;
            }
            else if ((varTheta <= 10.0) && (varTheta > 0.0))
            {
                scatterLoss = lossScatter + 103.4 + 0.332 * varTheta - 10.0 * Log10(varTheta);
            }
            else if ((varTheta <= 70.0) && (varTheta > 10.0))
            {
                scatterLoss = lossScatter + 97.1 + 0.212 * varTheta - 2.5 * Log10(varTheta);
            }
            else if (varTheta > 70.0)
            {
                scatterLoss = lossScatter + 86.8 + 0.157 * varTheta + 5.0 * Log10(varTheta);
            }

            double r05LossSumObsts;
            // Minimum takes the smaller loss. Example: maxEH 42.3 and scatter 55 give 42.3, and
            // against the 10000 marker the diffraction loss wins.
            if (modelParameters.LossMode == RoLossMode.Minimum)
            {
                r05LossSumObsts = scatterLoss;
                if (maxEH < scatterLoss)
                {
                    r05LossSumObsts = maxEH;
                }
            }
            else if (modelParameters.LossMode == RoLossMode.Maximum)
            {
                r05LossSumObsts = scatterLoss;
                // Maximum takes the larger loss, but falls back to the diffraction loss when
                // scatter holds the 10000 marker.
                if ((maxEH > scatterLoss) || (scatterLoss > 9999))
                {
                    r05LossSumObsts = maxEH;
                }
            }
            else if (modelParameters.LossMode == RoLossMode.Diffraction)
            {
                r05LossSumObsts = maxEH;
            }
            else if (modelParameters.LossMode == RoLossMode.Scatter)
            {
                r05LossSumObsts = scatterLoss;
                // Scatter-only mode returns 0 in place of the marker.
                if (scatterLoss > 9999)
                {
                    r05LossSumObsts = 0.0;
                }
            }
            else
            {
                // Any other mode blends both losses through the Figure9_9 table.
                r05LossSumObsts = Figure9_9.Interpolate_dB(maxEH, scatterLoss);
            }

            // The final loss never exceeds 200 dB.
            if (r05LossSumObsts > 200.0)
            {
                r05LossSumObsts = 200.0;
            }

            return r05LossSumObsts;

            #endregion
        }

        #endregion
    }
}
