/*
 * Works out ITM point-to-point loss from a terrain profile in three stages. First, qlrps sets the
 * frequency, refractivity and ground constants, and qlrpfl derives the horizons, the effective
 * heights and the terrain irregularity from the profile. Next, lrprop builds the reference
 * attenuation by joining fitted line-of-sight, diffraction and troposcatter curves. Last, avar
 * turns that reference into a quantile for the time, location and confidence deviates.
 * MitaTia_point_to_pointMDH_2 runs the stages in this order. The later stages read constants that
 * the d = 0 calls of adiff, ascat and alos and the lvar levels leave in instance fields.
 */
using System;
using System.Collections.Generic;
using System.Numerics;

namespace MitaTia.Tap7.PropagationModel.Itm
{
    /// <summary>
    /// The NTIA/ITS Longley-Rice irregular terrain model (ITM, version 1.2.2) in point-to-point
    /// mode, over the field bags of ItmModel70PflControllerAdapter.cs. The routines keep the
    /// public algorithm's names (qlrps, qlrpfl, lrprop, avar, ...); the values that the original
    /// keeps between calls are fields here, so one instance serves one thread.
    /// </summary>
    internal class NtiaItmModel
    {
        /// <summary>
        /// Used as the cube-root exponent in lrprop, adiff, ascat and avar.
        /// </summary>
        private const double Third = 1.0 / 3.0;

        /// <summary>
        /// Point-to-point loss beyond free space over a profile of intervals+1 elevations spaced step metres apart.
        /// seaRefractivity is N0 at sea level; a surfaceRefractivity above zero is used as Ns as it
        /// stands, otherwise Ns is N0 reduced to the profile's general elevation. time, location and
        /// situation are fractions (0.01 to 0.99); mdvar is the ITM variability mode code (base mode,
        /// plus 10 to drop location variability, plus 20 to drop situation variability).
        /// mode: -1 undefined, 0 line of sight, 5/6 single horizon diffraction/troposcatter, 9/10
        /// double horizon diffraction/troposcatter. errnum: the ITM warning level (0 none, 1 nearly
        /// out of range, 2 defaults substituted, 3 out of range combination, 4 out of range).
        /// </summary>
        public void MitaTia_point_to_pointMDH_2(IList<double> elevations, int intervals, double step,
            double txAgl_m, double rxAgl_m, double permittivity, double conductivity,
            double seaRefractivity, double surfaceRefractivity, double frequency_MHz,
            int climate, int polarization, double time, double location, double situation, int mdvar,
            out int mode, out double deltaH, out int errnum, out double loss,
            out double generalElevation, out double txEffectiveHeight, out double rxEffectiveHeight)
        {
            // Elev[0] is the transmit end and Elev[NSteps] the receive end; hzns and qlrpfl add
            // hg[0] and hg[1] to these ends.
            var pfl = new PflArray(elevations, intervals, step);
            // New state objects are made for each call, so nothing in prop, propv or propa carries
            // over; only the routines' instance fields do.
            var prop = new prop_type();
            var propv = new propv_type();
            var propa = new propa_type();

            mode = -1;
            prop.hg[0] = txAgl_m;
            prop.hg[1] = rxAgl_m;
            propv.klim = climate;
            prop.kwx = 0;
            // lvar 5 makes avar load all of its climate, mode and frequency constants on first
            // use; qlrpfl leaves it at 5.
            propv.lvar = 5;
            // Because mdp stays negative through qlrpfl, lrprop computes its path constants and
            // keeps prop.dist from the profile instead of replacing it with its d argument of 0.
            prop.mdp = -1;
            // Fractions become standard normal deviates. For example, qerfi(0.5) is about 0 and
            // qerfi(0.1) is about 1.28.
            var ztime = qerfi(time);
            var zloc = qerfi(location);
            var zconf = qerfi(situation);

            // General (system) elevation: the mean of the profile less its outer tenths.
            var ja = (int)(3.0 + 0.1 * pfl.NSteps);
            // With 100 intervals, ja is 13 and jb is 93, so Elev[10] through Elev[90] are summed
            // and divided by 81, leaving out ten elevations at each end.
            var jb = pfl.NSteps - ja + 6;
            var zsys = 0.0;
            for (var i = ja - 3; i <= jb - 3; i++)
                zsys += pfl.Elev[i];
            zsys /= jb - ja + 1;
            generalElevation = zsys;

            // When a surface value is given, zsysUsed stays 0, which makes qlrps skip its height
            // reduction of the refractivity.
            var ens = surfaceRefractivity;
            var zsysUsed = 0.0;
            if (ens <= 0.0)
            {
                ens = seaRefractivity;
                zsysUsed = zsys;
            }

            propv.mdvar = mdvar;
            // qlrps must run first, because qlrpfl and everything after it read wn, ens, gme and
            // zgnd from prop.
            qlrps(frequency_MHz, zsysUsed, ens, polarization, permittivity, conductivity, prop);
            qlrpfl(pfl, propv.klim, propv.mdvar, prop, propa, propv);

            deltaH = prop.dh;
            // The cast truncates toward zero, so a q of -0.5 gives 0 and takes the 4 branch rather
            // than line of sight, while q of 1 or more gives 8. One is then added when dist is no
            // more than dlsa or dx, and two otherwise. For example, q = 2500 with dist beyond both
            // gives 10.
            var q = prop.dist - propa.dla;
            if ((int)q < 0)
                mode = 0;
            else
            {
                mode = (int)q == 0 ? 4 : 8;
                if (prop.dist <= propa.dlsa || prop.dist <= propa.dx)
                    mode += 1;
                else
                    mode += 2;
            }

            // The reference attenuation that qlrpfl left in prop.aref is turned into the loss
            // quantile here.
            loss = avar(ztime, zloc, zconf, prop, propv);
            // kwx holds the highest warning level that lrprop or avar raised; it started at 0
            // above.
            errnum = prop.kwx;
            txEffectiveHeight = prop.he[0];
            rxEffectiveHeight = prop.he[1];
        }

        #region Preparation: qlrps, qlrpfl, hzns, zlsq1, d1thx, qtile

        /// <summary>
        /// Fills prop.wn from the frequency, prop.ens (reduced with height when zsys is not 0) and
        /// prop.gme from ens, and sets the complex ground value zgnd from the permittivity and
        /// conductivity.
        /// </summary>
        private static void qlrps(double fmhz, double zsys, double en0, int ipol, double eps, double sgm, prop_type prop)
        {
            const double gma = 157e-9;
            prop.wn = fmhz / 47.7;
            prop.ens = en0;
            // For example, ens 301 at a general elevation of 946 m becomes 301·e^-0.1 ≈ 272.4.
            if (zsys != 0.0)
                prop.ens *= Math.Exp(-zsys / 9460.0);
            prop.gme = gma * (1.0 - 0.04665 * Math.Exp(prop.ens / 179.3));
            var zq = new Complex(eps, 376.62 * sgm / prop.wn);
            var zgnd = Complex.Sqrt(zq - 1.0);
            // Any polarization code other than 0 divides the ground value by the complex
            // permittivity term.
            if (ipol != 0)
                zgnd = zgnd / zq;
            prop.zgnd = zgnd;
            prop.zgndreal = zgnd.Real;
            prop.zgndimag = zgnd.Imaginary;
        }

        /// <summary>
        /// Derives the path geometry from the profile: the distance, the horizons through hzns, dh
        /// over the central span and the effective heights. It then sets the lvar level and runs
        /// lrprop once so that prop.aref holds the reference attenuation.
        /// </summary>
        private void qlrpfl(PflArray pfl, int klimx, int mdvarx, prop_type prop, propa_type propa, propv_type propv)
        {
            var np = pfl.NSteps;
            // For example, 200 intervals of 100 m give a distance of 20,000 m.
            prop.dist = np * pfl.Stepm;
            hzns(pfl, prop);

            var xl = new double[2];
            for (var j = 0; j < 2; j++)
                xl[j] = Math.Min(15.0 * prop.hg[j], 0.1 * prop.dl[j]);
            xl[1] = prop.dist - xl[1];
            prop.dh = d1thx(pfl, xl[0], xl[1]);

            double za, zb, q;
            // This branch is taken when the horizon distances sum to more than 1.5 times the path,
            // as when hzns found no point above the ray and both dl stay at dist. The heights then
            // come from one fit over the central span, and the horizon distances and angles are
            // recomputed from them. Otherwise each end is fitted only out to 0.9 of its own
            // horizon.
            if (prop.dl[0] + prop.dl[1] > 1.5 * prop.dist)
            {
                zlsq1(pfl, xl[0], xl[1], out za, out zb);
                // Dim adds the height by which the end terrain stands above the fitted line, and
                // nothing when it lies below. For example, ground at 120 m over a fit of 100 m
                // with a 10 m antenna gives he = 30 m.
                prop.he[0] = prop.hg[0] + Dim(pfl.Elev[0], za);
                prop.he[1] = prop.hg[1] + Dim(pfl.Elev[np], zb);
                for (var j = 0; j < 2; j++)
                    prop.dl[j] = Math.Sqrt(2.0 * prop.he[j] / prop.gme) * Math.Exp(-0.07 * Math.Sqrt(prop.dh / Math.Max(prop.he[j], 5.0)));
                q = prop.dl[0] + prop.dl[1];
                // When the recomputed horizons do not reach across the path, both heights are
                // scaled by the squared ratio. For example, a 40 km path over a 20 km sum
                // multiplies each he by 4 before dl is recomputed.
                if (q <= prop.dist)
                {
                    q = Math.Pow(prop.dist / q, 2.0);
                    for (var j = 0; j < 2; j++)
                    {
                        prop.he[j] *= q;
                        prop.dl[j] = Math.Sqrt(2.0 * prop.he[j] / prop.gme) * Math.Exp(-0.07 * Math.Sqrt(prop.dh / Math.Max(prop.he[j], 5.0)));
                    }
                }
                for (var j = 0; j < 2; j++)
                {
                    q = Math.Sqrt(2.0 * prop.he[j] / prop.gme);
                    // The horizon angles follow from the effective heights, the recomputed horizon
                    // distances and dh.
                    prop.the[j] = (0.65 * prop.dh * (q / prop.dl[j] - 1.0) - 2.0 * prop.he[j]) / q;
                }
            }
            else
            {
                // q only receives the far-end value of each fit, which is not used.
                zlsq1(pfl, xl[0], 0.9 * prop.dl[0], out za, out q);
                zlsq1(pfl, prop.dist - 0.9 * prop.dl[1], xl[1], out q, out zb);
                prop.he[0] = prop.hg[0] + Dim(pfl.Elev[0], za);
                prop.he[1] = prop.hg[1] + Dim(pfl.Elev[np], zb);
            }

            // mdp is reset to -1 so that lrprop recomputes its path constants and keeps prop.dist.
            prop.mdp = -1;
            // lvar never falls below 3 here. It becomes at least 4 when a mode is given and 5 when
            // a climate is given, which sets how much avar reloads.
            propv.lvar = Math.Max(propv.lvar, 3);
            if (mdvarx >= 0)
            {
                propv.mdvar = mdvarx;
                propv.lvar = Math.Max(propv.lvar, 4);
            }
            if (klimx > 0)
            {
                propv.klim = klimx;
                propv.lvar = 5;
            }
            // With mdp negative, the call with d = 0 sets up the constants and computes aref at
            // prop.dist without changing the distance.
            lrprop(0.0, prop, propa);
        }

        /// <summary>Horizon distances and elevation angles of both terminals.</summary>
        private static void hzns(PflArray pfl, prop_type prop)
        {
            // Fills the[] and dl[] for both ends, starting from the straight line between the
            // antenna tips.
            var np = pfl.NSteps;
            var xi = pfl.Stepm;
            var za = pfl.Elev[0] + prop.hg[0];
            var zb = pfl.Elev[np] + prop.hg[1];
            var qc = 0.5 * prop.gme;
            var q = qc * prop.dist;
            // The starting angles are those of the line between the antenna tips, each less half
            // the curvature times the distance.
            prop.the[1] = (zb - za) / prop.dist;
            prop.the[0] = prop.the[1] - q;
            prop.the[1] = -prop.the[1] - q;
            // dl starts at the full distance and stays there when no profile point rises above the
            // ray.
            prop.dl[0] = prop.dist;
            prop.dl[1] = prop.dist;
            // With fewer than 2 intervals there are no inner points to test.
            if (np < 2)
                return;

            var sa = 0.0;
            var sb = prop.dist;
            var wq = true;
            for (var i = 1; i < np; i++)
            {
                sa += xi;
                sb -= xi;
                // q is the height of point i above the curved ray from the transmit antenna at the
                // current angle. A positive q raises the angle so the ray passes through the
                // point, and that point becomes the new horizon.
                q = pfl.Elev[i] - (qc * sa + prop.the[0]) * sa - za;
                if (q > 0.0)
                {
                    prop.the[0] += q / sa;
                    prop.dl[0] = sa;
                    wq = false;
                }
                // The receive-side horizon is searched only once a transmit-side horizon has been
                // found; before that, dl[1] stays at the full distance.
                if (!wq)
                {
                    q = pfl.Elev[i] - (qc * sb + prop.the[1]) * sb - zb;
                    if (q > 0.0)
                    {
                        prop.the[1] += q / sb;
                        prop.dl[1] = sb;
                    }
                }
            }
        }

        /// <summary>Least-squares line through the profile between x1 and x2: its heights at both ends.</summary>
        private static void zlsq1(PflArray z, double x1, double x2, out double z0, out double zn)
        {
            // Fits a straight line to the profile between the positions x1 and x2, given in
            // metres, and returns its heights at index 0 and at NSteps.
            double xn = z.NSteps;
            // x1 and x2 become profile indices clamped to 0..NSteps and truncated. If no span is
            // left, it is widened by one index on each side as far as the profile allows.
            double xa = (int)Dim(x1 / z.Stepm, 0.0);
            var xb = xn - (int)Dim(xn, x2 / z.Stepm);
            if (xb <= xa)
            {
                xa = Dim(xa, 1.0);
                xb = xn - Dim(xn, xb + 1.0);
            }
            var ja = (int)xa;
            var jb = (int)xb;
            var n = jb - ja;
            xa = xb - xa;
            // x runs from minus half the span, so the line is fitted about the span's midpoint xb,
            // and the two end samples enter with half weight.
            var x = -0.5 * xa;
            xb += x;
            var a = 0.5 * (z.Elev[ja] + z.Elev[jb]);
            var b = 0.5 * (z.Elev[ja] - z.Elev[jb]) * x;
            for (var i = 2; i <= n; i++)
            {
                ja++;
                x += 1.0;
                a += z.Elev[ja];
                b += z.Elev[ja] * x;
            }
            a /= xa;
            // a becomes the mean height and b the slope per index. z0 and zn are the line's
            // heights at index 0 and NSteps, extrapolated when the span is shorter than the
            // profile. For example, a level profile at 50 m gives a = 50 and b = 0, so both ends
            // come out at 50.
            b = b * 12.0 / ((xa * xa + 2.0) * xa);
            z0 = a - b * xb;
            zn = a + b * (xn - xb);
        }

        /// <summary>Terrain irregularity delta-h: the interdecile range of the profile less its trend.</summary>
        private static double d1thx(PflArray pfl, double x1, double x2)
        {
            // Spans of fewer than two intervals give dh = 0.
            var np = pfl.NSteps;
            var xa = x1 / pfl.Stepm;
            var xb = x2 / pfl.Stepm;
            if (xb - xa < 2.0)
                return 0.0;

            // The span is resampled at n evenly spaced points, with n between 35 and 245. For
            // example, a span of 92 intervals gives ka = 10, n = 95 and kb = 86.
            var ka = (int)(0.1 * (xb - xa + 8.0));
            ka = Math.Min(Math.Max(4, ka), 25);
            var n = 10 * ka - 5;
            var kb = n - ka + 1;
            double sn = n - 1;
            var s = new PflArray(new double[n], n - 1, 1.0);
            xb = (xb - xa) / sn;
            var k = (int)(xa + 1.0);
            xa -= k;
            // Each sample interpolates linearly between Elev[k-1] and Elev[k], and k moves forward
            // while the fractional offset xa is positive.
            for (var j = 0; j < n; j++)
            {
                while (xa > 0.0 && k < np)
                {
                    xa -= 1.0;
                    k++;
                }
                s.Elev[j] = pfl.Elev[k] + (pfl.Elev[k] - pfl.Elev[k - 1]) * xa;
                xa += xb;
            }

            // The least-squares trend through the samples is subtracted, so only the deviations
            // from it remain.
            zlsq1(s, 0.0, sn, out xa, out xb);
            xb = (xb - xa) / sn;
            for (var j = 0; j < n; j++)
            {
                s.Elev[j] -= xa;
                xa += xb;
            }

            // The difference between the deviations at sorted positions ka-1 and kb-1, counted
            // from the largest. qtile reorders s.Elev in place, and the second call works on the
            // reordered array.
            var d = qtile(n - 1, s.Elev, ka - 1) - qtile(n - 1, s.Elev, kb - 1);
            // The divisor rises toward 1 on long spans, so short spans get a larger dh. For
            // example, a 50 km span divides by 1 - 0.8e^-1 ≈ 0.706.
            return d / (1.0 - 0.8 * Math.Exp(-(x2 - x1) / 50.0e3));
        }

        /// <summary>The ir-th largest of a[0..nn] (partial sort in place).</summary>
        private static double qtile(int nn, IList<double> a, int ir)
        {
            var m = 0;
            var n = nn;
            // k is clamped to 0..nn, so a rank out of range returns the largest or the smallest
            // value.
            var k = Math.Min(Math.Max(0, ir), n);
            double q = 0;
            int i0 = 0, j1 = 0;
            var reload = true;
            // A selection in descending order. Values not below the pivot q are swept left and
            // values not above it right, and the range m..n narrows to the side that holds
            // position k. When neither scan stops short of k, q is returned as the value at k.
            while (true)
            {
                if (reload)
                {
                    q = a[k];
                    i0 = m;
                    j1 = n;
                }
                var i = i0;
                while (i <= n && a[i] >= q) i++;
                if (i > n) i = n;
                var j = j1;
                while (j >= m && a[j] <= q) j--;
                if (j < m) j = m;

                if (i < j)
                {
                    var r = a[i]; a[i] = a[j]; a[j] = r;
                    // With reload false, the same pivot is kept and the scans resume just past the
                    // swapped pair.
                    i0 = i + 1;
                    j1 = j - 1;
                    reload = false;
                }
                else if (i < k)
                {
                    // Position k lies right of where the scans crossed, so the lower bound moves
                    // past i and a new pivot is read from a[k].
                    a[k] = a[i];
                    a[i] = q;
                    m = i + 1;
                    reload = true;
                }
                else if (j > k)
                {
                    // Position k lies left of where the scans crossed, so the upper bound moves
                    // before j and a new pivot is read from a[k].
                    a[k] = a[j];
                    a[j] = q;
                    n = j - 1;
                    reload = true;
                }
                else
                    return q;
            }
        }

        #endregion

        #region Reference attenuation: lrprop, adiff, ascat, alos

        /// <summary>
        /// These flags mark the line-of-sight and troposcatter fits as done for the current path;
        /// lrprop clears them whenever it recomputes its path constants.
        /// </summary>
        private bool _wlos, _wscat;
        private double _dmin, _xae;

        /// <summary>
        /// Computes prop.aref at prop.dist. When mdp is not 0, it first computes the smooth-earth
        /// horizon distances, raises range warnings and fits the diffraction line. When mdp is 0 or
        /// more, it sets prop.dist to d before evaluating.
        /// </summary>
        private void lrprop(double d, prop_type prop, propa_type propa)
        {
            double q;
            if (prop.mdp != 0)
            {
                for (var j = 0; j < 2; j++)
                    propa.dls[j] = Math.Sqrt(2.0 * prop.he[j] / prop.gme);
                propa.dlsa = propa.dls[0] + propa.dls[1];
                propa.dla = prop.dl[0] + prop.dl[1];
                propa.tha = Math.Max(prop.the[0] + prop.the[1], -propa.dla * prop.gme);
                _wlos = false;
                _wscat = false;
                // Warning levels only ever rise: Math.Max keeps the highest level, and the level-4
                // checks assign 4 outright, which is the top level.
                if (prop.wn < 0.838 || prop.wn > 210.0)
                    prop.kwx = Math.Max(prop.kwx, 1);
                for (var j = 0; j < 2; j++)
                    if (prop.hg[j] < 1.0 || prop.hg[j] > 1000.0)
                        prop.kwx = Math.Max(prop.kwx, 1);
                for (var j = 0; j < 2; j++)
                    if (Math.Abs(prop.the[j]) > 200e-3 || prop.dl[j] < 0.1 * propa.dls[j] || prop.dl[j] > 3.0 * propa.dls[j])
                        prop.kwx = Math.Max(prop.kwx, 3);
                if (prop.ens < 250.0 || prop.ens > 400.0 || prop.gme < 75e-9 || prop.gme > 250e-9
                    || prop.zgndreal <= Math.Abs(prop.zgndimag) || prop.wn < 0.419 || prop.wn > 420.0)
                    prop.kwx = 4;
                for (var j = 0; j < 2; j++)
                    if (prop.hg[j] < 0.5 || prop.hg[j] > 3000.0)
                        prop.kwx = 4;

                // For example, effective heights of 50 m and 10 m give _dmin = 40 / 0.2 = 200 m;
                // shorter paths raise warning level 3 below.
                _dmin = Math.Abs(prop.he[0] - prop.he[1]) / 200e-3;
                // adiff with d = 0 must set the diffraction constants before the two samples at d3
                // and d4.
                adiff(0.0, prop, propa);
                _xae = Math.Pow(prop.wn * prop.gme * prop.gme, -Third);
                // Diffraction is fitted as a straight line through d3, at least dlsa, and d4, a
                // fixed multiple of _xae beyond it. For example, 30 dB at 60 km and 33 dB at 70 km
                // give emd = 0.0003 dB/m and aed = 12 dB.
                var d3 = Math.Max(propa.dlsa, 1.3787 * _xae + propa.dla);
                var d4 = d3 + 2.7574 * _xae;
                var a3 = adiff(d3, prop, propa);
                var a4 = adiff(d4, prop, propa);
                propa.emd = (a4 - a3) / (d4 - d3);
                propa.aed = a3 - propa.emd * d3;
            }

            if (prop.mdp >= 0)
            {
                prop.mdp = 0;
                // Only with mdp at 0 or above does d replace the distance, so the call from qlrpfl
                // keeps the profile distance.
                prop.dist = d;
            }

            // Beyond 1000 km raises level 1, below _dmin raises level 3, and outside 1 to 2000 km
            // sets level 4.
            if (prop.dist > 0.0)
            {
                if (prop.dist > 1000e3)
                    prop.kwx = Math.Max(prop.kwx, 1);
                if (prop.dist < _dmin)
                    prop.kwx = Math.Max(prop.kwx, 3);
                if (prop.dist < 1e3 || prop.dist > 2000e3)
                    prop.kwx = 4;
            }

            // Paths shorter than dlsa use the line-of-sight fit, computed once per path and cached
            // until _wlos is cleared.
            if (prop.dist < propa.dlsa)
            {
                if (!_wlos)
                {
                    alos(0.0, prop, propa);
                    var d2 = propa.dlsa;
                    var a2 = propa.aed + d2 * propa.emd;
                    // There are three fit distances: at d2 = dlsa the value comes from the
                    // diffraction line, and at d1 and d0 from alos.
                    var d0 = 1.908 * prop.wn * prop.he[0] * prop.he[1];
                    double d1;
                    if (propa.aed >= 0.0)
                    {
                        d0 = Math.Min(d0, 0.5 * propa.dla);
                        d1 = d0 + 0.25 * (propa.dla - d0);
                    }
                    else
                        d1 = Math.Max(-propa.aed / propa.emd, 0.25 * propa.dla);
                    var a1 = alos(d1, prop, propa);
                    var wq = false;
                    if (d0 < d1)
                    {
                        var a0 = alos(d0, prop, propa);
                        q = Math.Log(d2 / d0);
                        // ak2 is the coefficient of the log term in aref = ael + ak1·d + ak2·ln d
                        // that fits the three points; it is kept at 0 or above.
                        propa.ak2 = Math.Max(0.0, ((d2 - d0) * (a1 - a0) - (d1 - d0) * (a2 - a0)) / ((d2 - d0) * Math.Log(d1 / d0) - (d1 - d0) * q));
                        wq = propa.aed >= 0.0 || propa.ak2 > 0.0;
                        if (wq)
                        {
                            propa.ak1 = (a2 - a0 - propa.ak2 * q) / (d2 - d0);
                            // A negative slope is not kept. The fit falls back to a log term alone
                            // from d0 to d2, and to the diffraction slope emd when that term is
                            // also 0.
                            if (propa.ak1 < 0.0)
                            {
                                propa.ak1 = 0.0;
                                propa.ak2 = Dim(a2, a0) / q;
                                if (propa.ak2 == 0.0) propa.ak1 = propa.emd;
                            }
                        }
                    }
                    // Without a usable log fit, a straight line from d1 to d2 is used, again with
                    // emd when its slope comes out as 0.
                    if (!wq)
                    {
                        propa.ak1 = Dim(a2, a1) / (d2 - d1);
                        propa.ak2 = 0.0;
                        if (propa.ak1 == 0.0) propa.ak1 = propa.emd;
                    }
                    // ael makes the fitted curve meet the diffraction line at d2 = dlsa, so aref
                    // has no jump there.
                    propa.ael = a2 - propa.ak1 * d2 - propa.ak2 * Math.Log(d2);
                    _wlos = true;
                }
                // ln d needs d above 0; a distance of 0 or less is handled by the block below.
                if (prop.dist > 0.0)
                    prop.aref = propa.ael + propa.ak1 * prop.dist + propa.ak2 * Math.Log(prop.dist);
            }

            // From dlsa on, aref follows the diffraction line up to dx and the troposcatter line
            // beyond it.
            if (prop.dist <= 0.0 || prop.dist >= propa.dlsa)
            {
                if (!_wscat)
                {
                    ascat(0.0, prop, propa);
                    var d5 = propa.dla + 200e3;
                    var d6 = d5 + 200e3;
                    var a6 = ascat(d6, prop, propa);
                    var a5 = ascat(d5, prop, propa);
                    // An a5 of 1000 or more, such as the 1001 that ascat returns for low heights,
                    // leaves no separate scatter line. The scatter line then equals the
                    // diffraction line, and dx is 10,000 km.
                    if (a5 < 1000.0)
                    {
                        propa.ems = (a6 - a5) / 200e3;
                        // dx is where the diffraction and scatter lines cross, kept no less than
                        // dlsa or a distance beyond dla that grows with frequency. aes makes the
                        // two lines meet at dx.
                        propa.dx = Math.Max(propa.dlsa, Math.Max(propa.dla + 0.3 * _xae * Math.Log(47.7 * prop.wn), (a5 - propa.aed - propa.ems * d5) / (propa.emd - propa.ems)));
                        propa.aes = (propa.emd - propa.ems) * propa.dx + propa.aed;
                    }
                    else
                    {
                        propa.ems = propa.emd;
                        propa.aes = propa.aed;
                        propa.dx = 10.0e6;
                    }
                    _wscat = true;
                }
                if (prop.dist > propa.dx)
                    prop.aref = propa.aes + propa.ems * prop.dist;
                else
                    prop.aref = propa.aed + propa.emd * prop.dist;
            }
            // A negative reference attenuation is clamped to 0.
            prop.aref = Math.Max(prop.aref, 0.0);
        }

        /// <summary>
        /// These are the path constants that adiff sets when d is 0 and that every later adiff call
        /// reads.
        /// </summary>
        private double _wd1, _xd1, _afo, _qk, _aht, _xht;

        /// <summary>Diffraction attenuation at distance d; d = 0 prepares the path's constants.</summary>
        private double adiff(double d, prop_type prop, propa_type propa)
        {
            double a, q, pk, wa;
            if (d == 0)
            {
                // _qk first holds he0·he1 - hg0·hg1 for the _wd1 weight and is then reused for
                // 1/|zgnd|.
                q = prop.hg[0] * prop.hg[1];
                _qk = prop.he[0] * prop.he[1] - q;
                // With mdp negative, 10 is added, so a zero antenna-height product does not divide
                // by zero in _wd1.
                if (prop.mdp < 0)
                    q += 10.0;
                _wd1 = Math.Sqrt(1.0 + _qk / q);
                _xd1 = propa.dla + propa.tha / prop.gme;
                q = (1.0 - 0.8 * Math.Exp(-propa.dlsa / 50e3)) * prop.dh;
                q *= 0.78 * Math.Exp(-Math.Pow(q / 16.0, 0.25));
                // Capped at 15 dB.
                _afo = Math.Min(15.0, 2.171 * Math.Log(1.0 + 4.77e-4 * prop.hg[0] * prop.hg[1] * prop.wn * q));
                _qk = 1.0 / Complex.Abs(prop.zgnd);
                _aht = 20.0;
                _xht = 0.0;
                for (var j = 0; j < 2; j++)
                {
                    a = 0.5 * prop.dl[j] * prop.dl[j] / prop.he[j];
                    wa = Math.Pow(a * prop.wn, Third);
                    pk = _qk / wa;
                    q = (1.607 - pk) * 151.0 * wa * prop.dl[j] / a;
                    _xht += q;
                    _aht += fht(q, pk);
                }
                // The 0 returned only ends the setup; lrprop ignores it.
                return 0.0;
            }

            var th = propa.tha + d * prop.gme;
            var ds = d - propa.dla;
            q = 0.0795775 * prop.wn * ds * th * th;
            // One knife-edge loss from aknfe for each horizon, summed.
            var knifeEdges = aknfe(q * prop.dl[0] / (ds + prop.dl[0])) + aknfe(q * prop.dl[1] / (ds + prop.dl[1]));
            a = ds / th;
            wa = Math.Pow(a * prop.wn, Third);
            pk = _qk / wa;
            q = (1.607 - pk) * 151.0 * wa * th + _xht;
            var ar = 0.05751 * q - 4.343 * Math.Log(q) - _aht;
            q = (_wd1 + _xd1 / d) * Math.Min((1.0 - 0.8 * Math.Exp(-d / 50e3)) * prop.dh * prop.wn, 6283.2);
            // wd weights ar against the knife-edge sum. With dh = 0, q is 0 and wd is 1, so only
            // ar counts; rougher terrain shifts the weight toward the knife edges.
            var wd = 25.1 / (25.1 + Math.Sqrt(q));
            return ar * wd + (1.0 - wd) * knifeEdges + _afo;
        }

        /// <summary>
        /// These are the scatter constants. _h0s also keeps the last h0 so later calls can reuse
        /// it.
        /// </summary>
        private double _ad, _rr, _etq, _h0s;

        /// <summary>Troposcatter attenuation at distance d; d = 0 prepares the path's constants.</summary>
        private double ascat(double d, prop_type prop, propa_type propa)
        {
            if (d == 0.0)
            {
                _ad = prop.dl[0] - prop.dl[1];
                _rr = prop.he[1] / prop.he[0];
                // _ad is the absolute difference of the horizon distances, and _rr is inverted
                // with it so that both refer to the same end.
                if (_ad < 0.0)
                {
                    _ad = -_ad;
                    _rr = 1.0 / _rr;
                }
                _etq = (5.67e-6 * prop.ens - 2.32e-3) * prop.ens + 0.031;
                // -15 makes the first call with d above 0 compute h0.
                _h0s = -15.0;
                return 0.0;
            }

            double h0, th;
            // Once a stored h0 exceeds 15, it is reused without being recomputed.
            if (_h0s > 15.0)
                h0 = _h0s;
            else
            {
                th = prop.the[0] + prop.the[1] + d * prop.gme;
                var r2 = 2.0 * prop.wn * th;
                var r1 = r2 * prop.he[0];
                r2 *= prop.he[1];
                // When both products are below 0.2, 1001 is returned; lrprop treats 1000 or more
                // as having no scatter line.
                if (r1 < 0.2 && r2 < 0.2)
                    return 1001.0;
                var ss = (d - _ad) / (d + _ad);
                var q = _rr / ss;
                // ss is floored at 0.1 and q kept within 0.1..10 before their logs are taken,
                // which bounds the correction term.
                ss = Math.Max(0.1, ss);
                q = Math.Min(Math.Max(0.1, q), 10.0);
                var z0 = (d - _ad) * (d + _ad) * th * 0.25 / d;
                var et = (_etq * Math.Exp(-Math.Pow(Math.Min(1.7, z0 / 8.0e3), 6.0)) + 1.0) * z0 / 1.7556e3;
                var ett = Math.Max(et, 1.0);
                h0 = (h0f(r1, ett) + h0f(r2, ett)) * 0.5;
                h0 += Math.Min(h0, (1.38 - Math.Log(ett)) * Math.Log(ss) * Math.Log(q) * 0.49);
                h0 = Dim(h0, 0.0);
                // For et below 1, h0 is blended with a further term in proportion to et.
                if (et < 1.0)
                    h0 = et * h0 + (1.0 - et) * 4.343 * Math.Log(Math.Pow((1.0 + 1.4142 / r1) * (1.0 + 1.4142 / r2), 2.0) * (r1 + r2) / (r1 + r2 + 2.8284));
                // When h0 exceeds 15 and a stored h0 of 0 or more exists, the stored value is used
                // instead.
                if (h0 > 15.0 && _h0s >= 0.0)
                    h0 = _h0s;
            }
            _h0s = h0;
            th = propa.tha + d * prop.gme;
            return ahd(th * d) + 4.343 * Math.Log(47.7 * prop.wn * Math.Pow(th, 4.0)) - 0.1 * (prop.ens - 301.0) * Math.Exp(-th * d / 40e3) + h0;
        }

        /// <summary>
        /// The weight of the two-ray term against the extended diffraction line, set by alos when d
        /// is 0.
        /// </summary>
        private double _wls;

        /// <summary>Line-of-sight attenuation at distance d; d = 0 prepares the path's constants.</summary>
        private double alos(double d, prop_type prop, propa_type propa)
        {
            if (d == 0.0)
            {
                // On a smooth path (dh = 0), _wls is 1 and the result is the two-ray term alone;
                // rough terrain pulls it toward the diffraction line.
                _wls = 0.021 / (0.021 + prop.wn * prop.dh / Math.Max(10e3, propa.dlsa));
                return 0.0;
            }

            var q = (1.0 - 0.8 * Math.Exp(-d / 50e3)) * prop.dh;
            var s = 0.78 * q * Math.Exp(-Math.Pow(q / 16.0, 0.25));
            q = prop.he[0] + prop.he[1];
            var sps = q / Math.Sqrt(d * d + q * q);
            // The reflection coefficient, damped by the terrain roughness s.
            var r = (sps - prop.zgnd) / (sps + prop.zgnd) * Math.Exp(-Math.Min(10.0, prop.wn * s * sps));
            q = AbsSquared(r);
            // When |r|² is under 0.25 or under sps, r is scaled so that |r|² equals sps.
            if (q < 0.25 || q < sps)
                r = r * Math.Sqrt(sps / q);
            var alosv = propa.emd * d + propa.aed;
            q = prop.wn * prop.he[0] * prop.he[1] * 2.0 / d;
            // A phase above 1.57 is mapped to 3.14 - 2.4649/q, which keeps it below 3.14.
            if (q > 1.57)
                q = 3.14 - 2.4649 / q;
            return (-4.343 * Math.Log(AbsSquared(new Complex(Math.Cos(q), -Math.Sin(q)) + r)) - alosv) * _wls + alosv;
        }

        #endregion

        #region Variability: avar

        /// <summary>
        /// The variability constants that avar sets according to lvar. They persist between calls,
        /// and lvar 0 reuses all of them.
        /// </summary>
        private int _kdv;
        private double _dexa, _de, _vmd, _vs0, _sgl, _sgtm, _sgtp, _sgtd, _tgtd, _gm, _gp;
        private double _cv1, _cv2, _yv1, _yv2, _yv3, _csm1, _csm2, _ysm1, _ysm2, _ysm3;
        private double _csp1, _csp2, _ysp1, _ysp2, _ysp3, _csd1, _zd, _cfm1, _cfm2, _cfm3, _cfp1, _cfp2, _cfp3;
        private bool _ws, _w1;

        // Climate constants, one column per radio climate 1..7.
        private static readonly double[] bv1 = { -9.67, -0.62, 1.26, -9.21, -0.62, -0.39, 3.15 };
        private static readonly double[] bv2 = { 12.7, 9.19, 15.5, 9.05, 9.19, 2.86, 857.9 };
        private static readonly double[] xv1 = { 144.9e3, 228.9e3, 262.6e3, 84.1e3, 228.9e3, 141.7e3, 2222.0e3 };
        private static readonly double[] xv2 = { 190.3e3, 205.2e3, 185.2e3, 101.1e3, 205.2e3, 315.9e3, 164.8e3 };
        private static readonly double[] xv3 = { 133.8e3, 143.6e3, 99.8e3, 98.6e3, 143.6e3, 167.4e3, 116.3e3 };
        private static readonly double[] bsm1 = { 2.13, 2.66, 6.11, 1.98, 2.68, 6.86, 8.51 };
        private static readonly double[] bsm2 = { 159.5, 7.67, 6.65, 13.11, 7.16, 10.38, 169.8 };
        private static readonly double[] xsm1 = { 762.2e3, 100.4e3, 138.2e3, 139.1e3, 93.7e3, 187.8e3, 609.8e3 };
        private static readonly double[] xsm2 = { 123.6e3, 172.5e3, 242.2e3, 132.7e3, 186.8e3, 169.6e3, 119.9e3 };
        private static readonly double[] xsm3 = { 94.5e3, 136.4e3, 178.6e3, 193.5e3, 133.5e3, 108.9e3, 106.6e3 };
        private static readonly double[] bsp1 = { 2.11, 6.87, 10.08, 3.68, 4.75, 8.58, 8.43 };
        private static readonly double[] bsp2 = { 102.3, 15.53, 9.60, 159.3, 8.12, 13.97, 8.19 };
        private static readonly double[] xsp1 = { 636.9e3, 138.7e3, 165.3e3, 464.4e3, 93.2e3, 216.0e3, 136.2e3 };
        private static readonly double[] xsp2 = { 134.8e3, 143.7e3, 225.7e3, 93.1e3, 135.9e3, 152.0e3, 188.5e3 };
        private static readonly double[] xsp3 = { 95.6e3, 98.6e3, 129.7e3, 94.2e3, 113.4e3, 122.7e3, 122.9e3 };
        private static readonly double[] bsd1 = { 1.224, 0.801, 1.380, 1.000, 1.224, 1.518, 1.518 };
        private static readonly double[] bzd1 = { 1.282, 2.161, 1.282, 20.0, 1.282, 1.282, 1.282 };
        private static readonly double[] bfm1 = { 1.0, 1.0, 1.0, 1.0, 0.92, 1.0, 1.0 };
        private static readonly double[] bfm2 = { 0.0, 0.0, 0.0, 0.0, 0.25, 0.0, 0.0 };
        private static readonly double[] bfm3 = { 0.0, 0.0, 0.0, 0.0, 1.77, 0.0, 0.0 };
        private static readonly double[] bfp1 = { 1.0, 0.93, 1.0, 0.93, 0.93, 1.0, 1.0 };
        private static readonly double[] bfp2 = { 0.0, 0.31, 0.0, 0.19, 0.31, 0.0, 0.0 };
        private static readonly double[] bfp3 = { 0.0, 2.00, 0.0, 1.79, 2.00, 0.0, 0.0 };

        /// <summary>Loss quantile for the standard normal deviates of time, location and confidence.</summary>
        private double avar(double zzt, double zzl, double zzc, prop_type prop, propv_type propv)
        {
            const double rt = 7.8, rl = 24.0;
            double q;
            // Higher lvar levels reload more: 5 reloads the climate tables, 4 the mode, 3 the
            // frequency factors and 2 _dexa, while _de and the sigmas are recomputed whenever lvar
            // is above 0.
            if (propv.lvar > 0)
            {
                if (propv.lvar >= 5)
                {
                    // A climate outside 1..7 falls back to 5 with warning level 2.
                    if (propv.klim <= 0 || propv.klim > 7)
                    {
                        propv.klim = 5;
                        prop.kwx = Math.Max(prop.kwx, 2);
                    }
                    // For example, klim 5 reads index 4 of each table.
                    var k = propv.klim - 1;
                    _cv1 = bv1[k]; _cv2 = bv2[k]; _yv1 = xv1[k]; _yv2 = xv2[k]; _yv3 = xv3[k];
                    _csm1 = bsm1[k]; _csm2 = bsm2[k]; _ysm1 = xsm1[k]; _ysm2 = xsm2[k]; _ysm3 = xsm3[k];
                    _csp1 = bsp1[k]; _csp2 = bsp2[k]; _ysp1 = xsp1[k]; _ysp2 = xsp2[k]; _ysp3 = xsp3[k];
                    _csd1 = bsd1[k]; _zd = bzd1[k];
                    _cfm1 = bfm1[k]; _cfm2 = bfm2[k]; _cfm3 = bfm3[k];
                    _cfp1 = bfp1[k]; _cfp2 = bfp2[k]; _cfp3 = bfp3[k];
                }
                if (propv.lvar >= 4)
                {
                    _kdv = propv.mdvar;
                    // For example, mdvar 23 sets _ws, leaves _w1 off and gives base 3. A base
                    // outside 0..3 becomes 0 with warning level 2.
                    _ws = _kdv >= 20;
                    if (_ws) _kdv -= 20;
                    _w1 = _kdv >= 10;
                    if (_w1) _kdv -= 10;
                    if (_kdv < 0 || _kdv > 3)
                    {
                        _kdv = 0;
                        prop.kwx = Math.Max(prop.kwx, 2);
                    }
                }
                if (propv.lvar >= 3)
                {
                    q = Math.Log(0.133 * prop.wn);
                    _gm = _cfm1 + _cfm2 / (Math.Pow(_cfm3 * q, 2.0) + 1.0);
                    _gp = _cfp1 + _cfp2 / (Math.Pow(_cfp3 * q, 2.0) + 1.0);
                }
                if (propv.lvar >= 2)
                    _dexa = Math.Sqrt(18e6 * prop.he[0]) + Math.Sqrt(18e6 * prop.he[1]) + Math.Pow(575.7e12 / prop.wn, Third);
                // Below _dexa, _de is 130 km scaled by dist/_dexa, and above it _de is 130 km plus
                // the excess. A path half as long as _dexa gives 65 km.
                _de = prop.dist < _dexa ? 130e3 * prop.dist / _dexa : 130e3 + prop.dist - _dexa;

                _vmd = curve(_cv1, _cv2, _yv1, _yv2, _yv3, _de);
                _sgtm = curve(_csm1, _csm2, _ysm1, _ysm2, _ysm3, _de) * _gm;
                _sgtp = curve(_csp1, _csp2, _ysp1, _ysp2, _ysp3, _de) * _gp;
                _sgtd = _sgtp * _csd1;
                _tgtd = (_sgtp - _sgtd) * _zd;
                // _w1 sets the location spread _sgl to 0, and _ws sets the situation floor _vs0 to
                // 0.
                if (_w1)
                    _sgl = 0.0;
                else
                {
                    q = (1.0 - 0.8 * Math.Exp(-prop.dist / 50e3)) * prop.dh * prop.wn;
                    _sgl = 10.0 * q / (q + 13.0);
                }
                _vs0 = _ws ? 0.0 : Math.Pow(5.0 + 3.0 * Math.Exp(-_de / 100e3), 2.0);
                // lvar 0 marks the constants as current, so a later call with the same state goes
                // straight to the quantile.
                propv.lvar = 0;
            }

            var zt = zzt;
            var zl = zzl;
            var zc = zzc;
            // Mode 0 uses the confidence deviate for all three, 1 uses it for location, 2 uses
            // time for location, and 3 keeps all three apart.
            switch (_kdv)
            {
                case 0:
                    zt = zc;
                    zl = zc;
                    break;
                case 1:
                    zl = zc;
                    break;
                case 2:
                    zl = zt;
                    break;
            }
            // Any deviate beyond 3.1 in size raises warning level 1.
            if (Math.Abs(zt) > 3.1 || Math.Abs(zl) > 3.1 || Math.Abs(zc) > 3.1)
                prop.kwx = Math.Max(prop.kwx, 1);

            double sgt;
            // For negative zt the below-median sigma is used, up to _zd the above-median one, and
            // beyond _zd a sigma that shrinks toward _sgtd.
            if (zt < 0.0)
                sgt = _sgtm;
            else if (zt <= _zd)
                sgt = _sgtp;
            else
                sgt = _sgtd + _tgtd / zt;
            // vs adds the time and location spreads to the situation floor, each damped as the
            // confidence deviate grows.
            var vs = _vs0 + Math.Pow(sgt * zt, 2.0) / (rt + zc * zc) + Math.Pow(_sgl * zl, 2.0) / (rl + zc * zc);

            double yr;
            if (_kdv == 0)
            {
                yr = 0.0;
                propv.sgc = Math.Sqrt(sgt * sgt + _sgl * _sgl + vs);
            }
            else if (_kdv == 1)
            {
                yr = sgt * zt;
                propv.sgc = Math.Sqrt(_sgl * _sgl + vs);
            }
            else if (_kdv == 2)
            {
                yr = Math.Sqrt(sgt * sgt + _sgl * _sgl) * zt;
                propv.sgc = Math.Sqrt(vs);
            }
            else
            {
                yr = sgt * zt + _sgl * zl;
                propv.sgc = Math.Sqrt(vs);
            }

            // The loss is the reference less the median variability, the yr spread and sgc times
            // the confidence deviate.
            var avarv = prop.aref - _vmd - yr - propv.sgc * zc;
            // Negative values are pulled toward 0. For example, -10 becomes -10·39/129 ≈ -3.02.
            if (avarv < 0.0)
                avarv = avarv * (29.0 - avarv) / (29.0 - 10.0 * avarv);
            return avarv;
        }

        #endregion

        #region Small functions

        /// <summary>
        /// Positive difference: Dim(5, 3) is 2 and Dim(3, 5) is 0.
        /// </summary>
        private static double Dim(double x, double y)
        {
            return x > y ? x - y : 0.0;
        }

        /// <summary>
        /// |r|² without the square root that Complex.Abs would take.
        /// </summary>
        private static double AbsSquared(Complex r)
        {
            return r.Real * r.Real + r.Imaginary * r.Imaginary;
        }

        /// <summary>
        /// The two formulas nearly meet at v² = 5.76, where both give about 20.56 dB; a v² of 0
        /// gives 6.02 dB.
        /// </summary>
        private static double aknfe(double v2)
        {
            return v2 < 5.76 ? 6.02 + 9.11 * Math.Sqrt(v2) - 1.27 * v2 : 12.953 + 4.343 * Math.Log(v2);
        }

        /// <summary>
        /// Below 200, x uses the log form, or -117 + 17.372 ln x when pk is tiny or x·w³ is large.
        /// From 2000 on, the linear-log form is used alone, and between 200 and 2000 the two are
        /// blended by w.
        /// </summary>
        private static double fht(double x, double pk)
        {
            double w, fhtv;
            if (x < 200.0)
            {
                w = -Math.Log(pk);
                if (pk < 1e-5 || x * w * w * w > 5495.0)
                {
                    fhtv = -117.0;
                    if (x > 1.0)
                        fhtv += 17.372 * Math.Log(x);
                }
                else
                    fhtv = 2.5e-5 * x * x / pk - 8.686 * w - 15.0;
            }
            else
            {
                fhtv = 0.05751 * x - 4.343 * Math.Log(x);
                if (x < 2000.0)
                {
                    w = 0.0134 * x * Math.Exp(-0.005 * x);
                    fhtv = (1.0 - w) * fhtv + w * (17.372 * Math.Log(x) - 117.0);
                }
            }
            return fhtv;
        }

        /// <summary>
        /// h0f coefficients, one entry for each integer et from 1 to 5.
        /// </summary>
        private static readonly double[] H0a = { 25.0, 80.0, 177.0, 395.0, 705.0 };
        private static readonly double[] H0b = { 24.0, 45.0, 68.0, 80.0, 105.0 };

        private static double h0f(double r, double et)
        {
            // et is truncated and clamped to 1..5, and between integers the two neighbouring
            // entries are blended. For example, et 2.25 mixes entries 2 and 3 at 0.75 and 0.25.
            var it = (int)et;
            double q;
            if (it <= 0)
            {
                it = 1;
                q = 0.0;
            }
            else if (it >= 5)
            {
                it = 5;
                q = 0.0;
            }
            else
                q = et - it;
            var x = Math.Pow(1.0 / r, 2.0);
            var h0fv = 4.343 * Math.Log((H0a[it - 1] * x + H0b[it - 1]) * x + 1.0);
            if (q != 0.0)
                h0fv = (1.0 - q) * h0fv + q * 4.343 * Math.Log((H0a[it] * x + H0b[it]) * x + 1.0);
            return h0fv;
        }

        /// <summary>
        /// Three fits of th·d that switch at 10e3 and 70e3.
        /// </summary>
        private static double ahd(double td)
        {
            if (td <= 10e3)
                return 133.4 + 0.332e-3 * td - 4.343 * Math.Log(td);
            if (td <= 70e3)
                return 104.6 + 0.212e-3 * td - 1.086 * Math.Log(td);
            return 71.8 + 0.157e-3 * td + 2.171 * Math.Log(td);
        }

        /// <summary>
        /// The bracket peaks around x2 with width x3 and is multiplied by r/(1+r), which rises from
        /// 0 at de = 0 toward 1 well beyond x1; at de = x1 the bracket is halved.
        /// </summary>
        private static double curve(double c1, double c2, double x1, double x2, double x3, double de)
        {
            var r = Math.Pow(de / x1, 2.0);
            return (c1 + c2 / (1.0 + Math.Pow((de - x2) / x3, 2.0))) * r / (1.0 + r);
        }

        /// <summary>Standard normal deviate exceeded with probability q.</summary>
        private static double qerfi(double q)
        {
            const double c0 = 2.515516698, c1 = 0.802853, c2 = 0.010328;
            const double d1 = 1.432788, d2 = 0.189269, d3 = 0.001308;
            // A rational fit in t = sqrt(-2 ln p), where p is the smaller tail. p is floored at
            // 1e-6 so that q of 0 or 1 stays finite, and the sign follows the side of 0.5 on which
            // q lies.
            var x = 0.5 - q;
            var t = Math.Max(0.5 - Math.Abs(x), 0.000001);
            t = Math.Sqrt(-2.0 * Math.Log(t));
            var v = t - ((c2 * t + c1) * t + c0) / (((d3 * t + d2) * t + d1) * t + 1.0);
            return x < 0.0 ? -v : v;
        }

        #endregion
    }
}
