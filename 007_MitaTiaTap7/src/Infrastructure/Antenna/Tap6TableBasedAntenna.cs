/*
 * Gives antenna gain toward a path, in dB relative to the main lobe, from azimuth and elevation
 * tables keyed by degrees. Table gains are moved to AntennaGain.ConvertGain's relative scale,
 * interpolated linearly there, then returned to dBd minus the main lobe gain. Azimuth lookups wrap
 * across 360°; elevation lookups apply tilt and clamp to the end entries.
 */
using System.Diagnostics;
using System.Linq;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Infrastructure.Antenna
{
using System;
    using NLog;

    public class Tap6TableBasedAntenna : IAntenna
    {
        /// <summary>
        /// Lookups treat Key(0) as the lowest angle and LastKey as the highest, so entries must be
        /// sorted by angle.
        /// </summary>
        private readonly Table<double, double> _azimuthGainTable;
        private readonly Table<double, double> _elevationGainTable;

        /// <summary>
        /// Both tables must be non-null, as Count is read on each. minElevGain ends up holding the
        /// elevation table's largest value, and the main lobe gain becomes the larger of it and the
        /// given gain: 8 given with a table peak of 9 logs a warning and keeps 9.
        /// </summary>
        public Tap6TableBasedAntenna(double majorLobeGain_dBd, Table<double, double> azimuthGainTable, Table<double, double> elevationGainTable)
        {
            MainLobeGain_dBd = majorLobeGain_dBd;
            _azimuthGainTable = azimuthGainTable;
            _elevationGainTable = elevationGainTable;

            RequiredField_dBu = null;

            var minElevGain = majorLobeGain_dBd;
            if (_elevationGainTable.Count > 0)
            {
                minElevGain = _elevationGainTable.GetEnumerableValues().Max();
            }
            if (Math.Abs(majorLobeGain_dBd - minElevGain) > 1.0E-6)
            {
                NLog.LogManager.GetCurrentClassLogger().Warn("Antenna file major lobe gain {0} != max elevation gain {1}", majorLobeGain_dBd, minElevGain);
            }
            MainLobeGain_dBd = Math.Max(minElevGain, majorLobeGain_dBd);

            // An empty table makes that axis unity gain, so its lookup returns 0 without reading
            // the table.
            AzimuthUnityGain = _azimuthGainTable.Count == 0;
            ElevationUnityGain = _elevationGainTable.Count == 0;
        }
        public Tap6TableBasedAntenna(double requiredField_dBu, double majorLobeGain_dBd, Table<double, double> azimuthGainTable, Table<double, double> elevationGainTable)
            : this(majorLobeGain_dBd, azimuthGainTable, elevationGainTable)
        {
            RequiredField_dBu = requiredField_dBu;
        }

        public double MainLobeGain_dBd { get; }
        public bool AzimuthUnityGain { get; }
        public bool ElevationUnityGain { get; }
        public double? RequiredField_dBu { get; }



        /// <summary>
        /// errorCode is −1 only in the empty-table branch, which returns relGainOnError_dBd; every
        /// other path leaves it at 0.
        /// </summary>
        public double InterpolateAzimuthGain_rel_dBd(double az_deg, IAntennaInstallation antennaInstallation, double relGainOnError_dBd, out int errorCode)
        {
            errorCode = 0;

            if (AzimuthUnityGain) { return 0.0; }

            if (_azimuthGainTable.Count < 1)
            {
                NLog.LogManager.GetCurrentClassLogger().Error("InterpolateAzimuthGain: no gain table, use {0} for gain", relGainOnError_dBd);
                errorCode = -1;
                return relGainOnError_dBd;
            }
            // Orientation arrives in radians; after subtracting it, 0 means the bearing equals the
            // orientation, e.g. bearing 30° with orientation 90° gives −60° before wrapping.
            var az_deg_oriented = Angle.WrapRange360Deg(az_deg - antennaInstallation.Orientation_rad.RadToDeg());

            double rElGainRel;

            // Below the first key the bearing lies in the gap wrapping from the last entry through
            // 360° to the first. Keys 10 and 350 make a 10 + 360 − 350 = 20° gap; bearing 0 sits 0
            // + 360 − 350 = 10° in, halfway.
            if (az_deg_oriented < _azimuthGainTable.Key(0))
            {
                var angle2 = _azimuthGainTable.Key(0);
                var gain2 = GaindBdToRel(_azimuthGainTable.Value(0));
                var angle1 = _azimuthGainTable.LastKey;
                var gain1 = GaindBdToRel(_azimuthGainTable.LastValue);
                var difftotal = angle2 + 360.0 - angle1;
                // The gap is zero only when the last key is the first plus 360, e.g. 0 and 360;
                // the first entry's gain is then used.
                if (Math.Abs(difftotal - 0.0) > 5E-323)
                {
                    rElGainRel = gain1 + (gain2 - gain1) * (az_deg_oriented + 360.0 - angle1) / (difftotal);
                }
                else
                {
                    rElGainRel = gain2;
                }

                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateAzimuthGain: {0} @ {5} ({6} not oriented) from [{1}, {2}] [{3}, {4}] (< first entry)", rElGainRel, angle2, gain2, angle1, gain1, az_deg_oriented, az_deg);
            }
            else if (az_deg_oriented >= _azimuthGainTable.LastKey)
            {
                var angle2 = _azimuthGainTable.Key(0);
                var gain2 = GaindBdToRel(_azimuthGainTable.Value(0));
                var angle1 = _azimuthGainTable.LastKey;
                var gain1 = GaindBdToRel(_azimuthGainTable.LastValue);
                var difftotal = angle2 + 360.0 - angle1;
                if (Math.Abs(difftotal - 0.0) > 5E-323)
                {
                    rElGainRel = gain1 + (gain2 - gain1) * (az_deg_oriented - angle1) / (difftotal);
                }
                else
                {

                    rElGainRel = gain2;
                }

                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateAzimuthGain: {0} @ {5} ({6} not oriented) from [{1}, {2}] [{3}, {4}] (>= last entry)", rElGainRel, angle2, gain2, angle1, gain1, az_deg_oriented, az_deg);
            }
            else
            {
                // Here angle2/gain2 come from entry ii and angle1/gain1 from ii + 1, so
                // interpolation runs from gain2 toward gain1, the reverse of the wrap branches'
                // naming.
                var ii = _azimuthGainTable.FindLowerTableEntry(az_deg_oriented);

                var angle2 = _azimuthGainTable.Key(ii);
                var gain2 = GaindBdToRel(_azimuthGainTable.Value(ii));
                var angle1 = _azimuthGainTable.Key(ii + 1);
                var gain1 = GaindBdToRel(_azimuthGainTable.Value(ii + 1));
                var diff = angle1 - angle2;
                if (Math.Abs(diff - 0.0) > 5E-323)
                {
                    rElGainRel = gain2 + (gain1 - gain2) * (az_deg_oriented - angle2) / diff;
                }
                else
                {
                    rElGainRel = gain2;
                }

                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateAzimuthGain: {0} @ {5} ({6} not oriented) from [{1}, {2}] [{3}, {4}] (entry {7})", rElGainRel, angle2, gain2, angle1, gain1, az_deg_oriented, az_deg, ii);
            }

            // Back in dBd, subtracting MainLobeGain_dBd makes the result relative to the main lobe
            // rather than absolute.
            var tuple = AntennaGain.ConvertGain(rElGainRel, "REL", "dBd");
            var azimuth_gain_dbd = tuple.Item1;
            var rAzInterpGaindBd = azimuth_gain_dbd - MainLobeGain_dBd;
            return rAzInterpGaindBd;
        }



        public double InterpolateElevationGainRelDbd(double az_deg, double txRxElevAngle_deg, IAntennaInstallation antennaInstallation, ElevationGainInterpolationMode mode, double relGainOnError_dBd, out int errorCode)
        {
            errorCode = 0;

            if (ElevationUnityGain) { return 0.0; }

            if (_elevationGainTable.Count < 1)
            {
                NLog.LogManager.GetCurrentClassLogger().Error("InterpolateElevationGain: no gain table, use {0} for gain", relGainOnError_dBd);
                errorCode = -1;
                return relGainOnError_dBd;
            }

            var elSumDeg = txRxElevAngle_deg;
            // HorizontalPlane drops the path's elevation but still applies tilt below; modes other
            // than these two use txRxElevAngle_deg as passed.
            if (mode == ElevationGainInterpolationMode.HorizontalPlane)
            {
                elSumDeg = 0;
            }
            else if (mode == ElevationGainInterpolationMode.MajorLobe)
            {
                // MajorLobe returns the gain relative to the main lobe, which is 0 dB, and
                // skips tilt and table lookup.
                return 0.0;
            }

            var antennaCenterElevDeg = antennaInstallation.ElectricalTilt_rad.RadToDeg();
            // Unlike the azimuth method, this holds the orientation itself, not a bearing relative
            // to it.
            var az_deg_oriented = antennaInstallation.Orientation_rad.RadToDeg();
            var eFinalEle = antennaInstallation.MechanicalTilt_rad.RadToDeg();

            // Mechanical tilt counts in proportion to the cosine of the bearing's offset from the
            // orientation. Elevation 2°, electrical tilt 3°, mechanical tilt 4°, 60° off
            // orientation: 2 − 3 − 0.5 × 4 = −3°; directly behind: 2 − 3 + 4 = 3°. A zero
            // mechanical tilt would zero the cosine term anyway.
            if (antennaInstallation.MechanicalTilt_rad != 0)
            {
                elSumDeg = elSumDeg - antennaCenterElevDeg - (Math.Cos((az_deg - az_deg_oriented).DegToRad()) * eFinalEle);
            }
            else
            {
                elSumDeg = elSumDeg - antennaCenterElevDeg;
            }

            double rGainElevationRel;

            // Angles beyond either end take that end entry's gain unchanged; there is no
            // extrapolation and, unlike azimuth, no wrap.
            if (elSumDeg <= _elevationGainTable.Key(0))
            {
                rGainElevationRel = GaindBdToRel(_elevationGainTable.Value(0));
                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateElevationGain: {0} @ {1} effective elevation (<= first entry); mode {2}, path az {3}, path elev {4}, ant orient {5}, mech tilt {6}, elect tilt {7} ", rGainElevationRel, elSumDeg, mode, az_deg, txRxElevAngle_deg, az_deg_oriented, eFinalEle, antennaCenterElevDeg);
            }
            else if (elSumDeg >= _elevationGainTable.LastKey)
            {
                rGainElevationRel = GaindBdToRel(_elevationGainTable.LastValue);
                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateElevationGain: {0} @ {1} effective elevation (>= last entry); mode {2}, path az {3}, path elev {4}, ant orient {5}, mech tilt {6}, elect tilt {7} ", rGainElevationRel, elSumDeg, mode, az_deg, txRxElevAngle_deg, az_deg_oriented, eFinalEle, antennaCenterElevDeg);
            }
            else
            {
                var ii = _elevationGainTable.FindLowerTableEntry(elSumDeg);
                var keya = _elevationGainTable.Key(ii);
                var gaina = GaindBdToRel(_elevationGainTable.Value(ii));
                var keyb = _elevationGainTable.Key(ii + 1);
                var gainb = GaindBdToRel(_elevationGainTable.Value(ii + 1));
                var diff = keyb - keya;
                if (Math.Abs(diff - 0.0) > 5E-323)
                {
                    rGainElevationRel = gaina + (gainb - gaina) * (elSumDeg - keya) / diff;
                }
                else
                {
                    rGainElevationRel = gaina;
                }
                NLog.LogManager.GetCurrentClassLogger().Trace("InterpolateElevationGain: {0} @ {1} effective elevation from [{2}, {3}] [{4}, {5}] (entry {6}); mode {7}, path az {8}, path elev {9}, ant orient {10}, mech tilt {11}, elect tilt {12} ", rGainElevationRel, elSumDeg, keya, gaina, keyb, gainb, ii, mode, az_deg, txRxElevAngle_deg, az_deg_oriented, eFinalEle, antennaCenterElevDeg);
            }

            var tuple = AntennaGain.ConvertGain(rGainElevationRel, "REL", "dBd");
            var elevation_gain_dbd = tuple.Item1;
            var rGainElevationDb = elevation_gain_dbd - MainLobeGain_dBd;
            return rGainElevationDb;
        }

        /// <summary>
        /// Converts a table value from dBd to the relative scale used for interpolation, keeping
        /// Item1 of ConvertGain's result.
        /// </summary>
        private double GaindBdToRel(double gain_dbd)
        {
            var tuple = AntennaGain.ConvertGain(gain_dbd, "dBd", "REL");
            return tuple.Item1;
        }
    }
}
