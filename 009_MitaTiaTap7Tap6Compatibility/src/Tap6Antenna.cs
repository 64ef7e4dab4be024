/*
 * Reads an antenna pattern from the "antenna data" section of an INI file and serves IAntenna
 * calls by forwarding them to an inner antenna chosen while reading. The file's main-lobe gain and
 * units take precedence over the task's values, which are only compared and logged. Records keyed
 * hrec become the azimuth table and vrec the elevation table, each converted to dBd and sorted by
 * angle. With both tables empty an omnidirectional antenna is used, otherwise a table-based one.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Infrastructure.Antenna;

namespace MitaTia.Tap7.Tap6Compatibility
{
    internal class Tap6Antenna : IAntenna
    {
        /// <summary>
        /// Set once in ReadAntennaSpecs, which both constructors call. The unity-gain properties
        /// and both interpolation methods forward to it.
        /// </summary>
        private IAntenna _antennaImplementation;

        internal Tap6Antenna(string taskAntennaIniPath, double taskMajorLobeGain, string taskMajorLobeGainUnits, AntennaInstallation antennaInstallation)
        {
            // Null means no required field was supplied; only the second constructor sets a value.
            RequiredField_dBu = null;
            AntennaFilePath = taskAntennaIniPath;
            if (!File.Exists(AntennaFilePath)) throw new FileNotFoundException("Antenna file not found for task file " + taskAntennaIniPath);
            ReadAntennaSpecs(taskMajorLobeGain, taskMajorLobeGainUnits, antennaInstallation);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        internal Tap6Antenna(string taskAntennaIniPath, double taskMajorLobeGain, string taskMajorLobeGainUnits, AntennaInstallation antennaInstallation, double requiredField_dBu)
        {
            RequiredField_dBu = requiredField_dBu;
            AntennaFilePath = taskAntennaIniPath;
            if (!File.Exists(AntennaFilePath)) throw new FileNotFoundException("Antenna file not found for task file " + taskAntennaIniPath);
            ReadAntennaSpecs(taskMajorLobeGain, taskMajorLobeGainUnits, antennaInstallation);
        }

        public string AntennaFilePath { get; private set; }

        public double MainLobeGain_dBd { get; private set; }

        public bool AzimuthUnityGain => _antennaImplementation.AzimuthUnityGain;

        public bool ElevationUnityGain => _antennaImplementation.ElevationUnityGain;

        public double? RequiredField_dBu { get; private set; }

        public double InterpolateAzimuthGain_rel_dBd(double az_deg, IAntennaInstallation antennaInstallation, double relGainOnError_dBd, out int errorCode)
        {
            return _antennaImplementation.InterpolateAzimuthGain_rel_dBd(az_deg, antennaInstallation, relGainOnError_dBd, out errorCode);
        }

        public double InterpolateElevationGainRelDbd(double az_deg, double txRxElevAngle_deg, IAntennaInstallation antennaInstallation, ElevationGainInterpolationMode mode, double relGainOnError_dBd,
            out int errorCode)
        {
            return _antennaImplementation.InterpolateElevationGainRelDbd(az_deg, txRxElevAngle_deg, antennaInstallation, mode, relGainOnError_dBd, out errorCode);
        }

        private void ReadAntennaSpecs(double taskMajorLobeGain, string taskMajorLobeGainUnits, AntennaInstallation antennaInstallation)
        {
            var iniFile = new IniFile();
            iniFile.Read(AntennaFilePath);
            var section = iniFile.Section("antenna data");
            // antenna file is authoritative
            var antennaFileMajorLobeGain = TextConverter.Convert(section["tx_a1gain"], 1.0, GetType().Name);
            var antennaFileMajorLobeGainUnits = section["tx_a1gnun"];
            // A tolerance of 1e-6 absorbs text rounding. File 6.0 against task 6.0000001 passes
            // quietly, 6.0 against 6.5 warns, and the file value is used either way.
            if (Math.Abs(antennaFileMajorLobeGain - taskMajorLobeGain) > 1.0e-6)
            {
                LogManager.GetCurrentClassLogger().Warn("Antenna file major lobe gain {0} != task file major lobe gain {1}" ,
                    antennaFileMajorLobeGain, taskMajorLobeGain);
            }
            // Compared ignoring case, so "DBD" against "dBd" does not warn.
            if (! String.Equals(antennaFileMajorLobeGainUnits, taskMajorLobeGainUnits, StringComparison.OrdinalIgnoreCase))
            {
                LogManager.GetCurrentClassLogger().Warn("Antenna file major lobe gain units {0} != task file major lobe gain units {1}",
                    antennaFileMajorLobeGainUnits, taskMajorLobeGainUnits);
            }
            // NOTE: Output of this conversion is available in the MainLobeGain_dBd property
            var antennaFileMajorLobeGain_dBd = AntennaGain.ConvertGain(antennaFileMajorLobeGain, antennaFileMajorLobeGainUnits, "dBd");
            // A failed conversion is logged and refuses the antenna file.
            if (! antennaFileMajorLobeGain_dBd.Item2)
            {
                // Item1 holds the converted gain, Item2 the success flag and Item3 the error
                // message. The message also becomes the exception text, with tx_a1gnun as the
                // parameter name.
                LogManager.GetCurrentClassLogger().Error("Antenna gain units {0} are not dBd; conversion error {1}", antennaFileMajorLobeGainUnits,
                    antennaFileMajorLobeGain_dBd.Item3);
                throw new ArgumentException(antennaFileMajorLobeGain_dBd.Item3, "tx_a1gnun");
            }
            MainLobeGain_dBd = antennaFileMajorLobeGain_dBd.Item1;

            // Keys match by prefix ignoring case. Record order in the file does not matter,
            // because GetGains sorts by angle.
            var table1Recs = section.Where(kv => kv.Key.StartsWith("hrec", StringComparison.OrdinalIgnoreCase));
            var gainTableAz = new Table<double, double>(GetGains(table1Recs, antennaFileMajorLobeGainUnits, false));
            var table2Recs = section.Where(kv => kv.Key.StartsWith("vrec", StringComparison.OrdinalIgnoreCase));
            // Only elevation angles are negated for an inverted installation; azimuth angles are
            // kept as read.
            var gainTableEl = new Table<double, double>(GetGains(table2Recs, antennaFileMajorLobeGainUnits, antennaInstallation.IsInverted));

            // In rare occasions, a MitaTia distributed antenna will include a null antenna; create a plot as though it is the standard Tap7 null antenna.
            if (gainTableAz.Count == 0 && gainTableEl.Count == 0)
            {
                // Unity azimuth gain depends on the raw file gain being 0 within 1e-9, before unit
                // conversion: 0 gives true and 2.15 gives false.
                var unityGainForAZ = Math.Abs(antennaFileMajorLobeGain - 0.0) < 1e-9;
                _antennaImplementation = new OmnidirectionalAntenna(MainLobeGain_dBd, unityGainForAZ);
            }
            else
            {
                _antennaImplementation = new Tap6TableBasedAntenna(MainLobeGain_dBd, gainTableAz, gainTableEl);
            }
        }

        /// <summary>
        /// Each value is split on '|', and tokens 1 and 2 are read as angle and gain while token 0
        /// is skipped. From the sample line "   6.0|   64.0|   -14.0", angle 64.0 (or -64.0 when
        /// inverted) maps to -14.0 converted to dBd. A value with fewer than three tokens throws
        /// IndexOutOfRangeException, and a repeated angle keeps the gain of the last record.
        /// </summary>
        private SortedDictionary<double, double> GetGains(IEnumerable<KeyValuePair<string, string>> recs, string majorLobeGainUnits, bool invertAngles)
        {
            var gainTable = new SortedDictionary<double, double>();
            var delimiters = new[] { '|' };
            var angleMultiplier = invertAngles ? -1.0 : 1.0;
            // 00100000=   3.0|   60.0|    -0.0
            // 00200000=   6.0|   64.0|   -14.0
            foreach (var kv in recs)
            {
                var tokens = kv.Value.Split(delimiters);
                var angle = angleMultiplier * TextConverter.Convert(tokens[1], -1.0, "Tap6Antenna.GetGains");
                var gain = TextConverter.Convert(tokens[2], -1.0, "Tap6Antenna.GetGains");
                gainTable[angle] = AntennaGain.ConvertGain(gain, majorLobeGainUnits, "dBd").Item1;
            }
            return gainTable;
        }

        /// <summary>
        /// The antenna file sits in the same directory, with the first character of the task file
        /// name replaced by "A": T1234.ini gives A1234.ini. Any failure, including a missing file
        /// or an empty file name, is logged and rethrown as ArgumentException. That exception
        /// carries the task path as its message and the cause as its inner exception.
        /// </summary>
        public static Tap6Antenna FromTaskIni(string taskIniPath, double taskMajorLobeGain, string taskMajorLobeGainUnits, AntennaInstallation antennaInstallation)
        {
            Tap6Antenna antenna;
            try
            {
                var taskIniDirectory = Path.GetDirectoryName(taskIniPath);
                var taskIniFilename = Path.GetFileName(taskIniPath);
                var antennaIniFilename = "A" + taskIniFilename.Substring(1);
                var antennaIniPath = Path.Combine(taskIniDirectory, antennaIniFilename);
                if (!File.Exists(antennaIniPath)) throw new FileNotFoundException("Antenna file not found for task file " + taskIniPath);
                antenna = new Tap6Antenna(antennaIniPath, taskMajorLobeGain, taskMajorLobeGainUnits, antennaInstallation);
            }
            catch (Exception ex)
            {
                LogManager.GetCurrentClassLogger().Error("Tap6Antenna.FromTaskIni", ex);
                throw new ArgumentException(taskIniPath, ex);
            }
            return antenna;
        }
    }
}
