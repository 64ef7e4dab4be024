/*
 * Builds radial study job parameters from a TAP6 task. The constructor first reads the study point
 * step and the target-study flag from the task INI's "Field Dis" section. It then finds the
 * companion "E" file beside the task INI and parses each "Path" entry of that file's "Elevation
 * Data" section into a radial. Read builds the wrapped parameters object that Radials and
 * StudyPointStep_m delegate to, and it also sets TopoStep and Tap6Radials as side effects.
 * ReadFieldDis must therefore run before Read, because Read needs the step it returns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using NLog;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Radial;

namespace MitaTia.Tap7.Tap6Compatibility
{
    
    /// <summary>
    /// Provides parameters based on the TAP6 Fieldstrength study INI and
    /// </summary>
    public class Tap6RadialStudyParameters : IRadialStudyJobParameters
    {
        /// <summary>
        /// Holds the radials (sorted by azimuth) and the study point step in metres, built once by
        /// Read in the constructor.
        /// </summary>
        private readonly IRadialStudyJobParameters _params;

        /// <param name="task">Non-null</param>
        public Tap6RadialStudyParameters(Tap6Task task, IniFile taskini)
        {
            task.ThrowIfNull();
            taskini.ThrowIfNull();
            // Task is assigned before the file checks, so it is set even on the instance whose
            // constructor goes on to throw.
            Task = task;
            var filename = Path.GetFileName(task.IniPath);
            var dirname = Path.GetDirectoryName(task.IniPath);
            if (filename == null)
                throw new InvalidOperationException("task.IniPath contains no filename!");
            // The E file shares the task INI's name except for its first character. For example,
            // "Xabc.ini" gives base "abc.ini" and, below, "Eabc.ini" in the same folder.
            var ebase = filename.Substring(1);
            if (dirname == null)
                throw new InvalidOperationException("task.IniPath contains no path!");
            var efileName = "E" + ebase;
            var efilePath = Path.Combine(dirname, efileName);
            if (!File.Exists(efilePath))
                throw new FileNotFoundException("TAP6 \"E\" file not found");
            // ReadFieldDis also sets IsTargetStudy. Its metre step is passed to Read as the study
            // point step.
            var stepDistance = ReadFieldDis(taskini);
            _params = Read(efilePath, stepDistance);
        }

        /// <summary>
        /// Topography sample spacing in metres, taken from the first parsed radial. It stays -1
        /// when the E file has no "Path" keys.
        /// </summary>
        public Double TopoStep
        {
            get;
            private set;
        }

        public Tap6Task Task
        {
            get;
            private set;
        }

        public IList<IPolarVector> Radials
        {
            get
            {
                return _params.Radials;
            }
        }

        public Double StudyPointStep_m
        {
            get
            {
                return _params.StudyPointStep_m;
            }
        }

        /// <summary>
        /// The same vectors as Radials, kept with their TAP6 type so callers can reach EndPoint and
        /// TopoStep_m; also sorted by ascending azimuth.
        /// </summary>
        public IList<Tap6RadialVector> Tap6Radials
        {
            get;
            private set;
        }

        /// <summary>
        /// True only when the "Field Dis" section has an "End Only" value that converts to a
        /// non-zero number.
        /// </summary>
        public Boolean IsTargetStudy
        {
            get;
            private set;
        }

        private Double ReadFieldDis(IniFile ini)
        {
            var fdSect = ini.Section("Field Dis");
            var step = TextConverter.Convert(fdSect["Step"], 0d, "Tap6RadialStudyParameters.ReadFieldDis");
            var stepUnit = fdSect["Step Units"];
            // The raw step is scaled by the factor for the "Step Units" string. For example, a
            // step of 0.1 with a factor of 1000 gives 100 m.
            step *= Length.GetToMetersConversion(stepUnit);

            // Reset first, so a missing "End Only" key leaves the study as a non-target study.
            IsTargetStudy = false;
            String val;
            // TAPWIN6 Parameter: mTapScanFieldDisEndRadius
            if (fdSect.TryGetValue("End Only", out val))
            {
                IsTargetStudy = TextConverter.Convert(val, 0, "Tap6RadialStudyParameters.ReadFieldDis") != 0;
            }
            return step;
        }

        private RadialStudyJobParameters Read(String efileFullpath, Double studyPointStep)
        {
            var eIni = new IniFile();
            eIni.Read(efileFullpath);

            var elevSect = eIni.Section("Elevation Data");
            int pathCount;
            // A "numpaths" value that is not an integer makes Read return null before TopoStep or
            // Tap6Radials are assigned.
            if (!int.TryParse(elevSect["numpaths"], out pathCount))
                return null;
            // A negative value marks "no radial seen yet"; the first radial's step replaces it.
            Double topoStep = -1.0;
            // pathCount only sizes the lists. The radials actually read are the keys that start
            // with "Path" (case-insensitive), whatever their number.
            var radials = new List<IPolarVector>(pathCount);
            var tap6radials = new List<Tap6RadialVector>(pathCount);
            var pathKeys = elevSect.Keys.Where(k => k.StartsWith("Path", StringComparison.OrdinalIgnoreCase));
            foreach (var pathKey in pathKeys)
            {
                var path = elevSect[pathKey];
                var t6radial = new Tap6RadialVector(path);
                if (topoStep < 0.0)
                {
                    topoStep = t6radial.TopoStep_m;
                }
                else if (Math.Abs(topoStep - t6radial.TopoStep_m) > 1.0e-9) // should be the same!
                {
                    // Placeholders {2}, {0} and {1} are filled with the azimuth, this radial's
                    // step and the first step.
                    LogManager.GetCurrentClassLogger().Error("the {2} deg radial's topo step {0} does not equal the first topo step {1}", t6radial.TopoStep_m, topoStep, t6radial.Azimuth_deg);
                }
                radials.Add(t6radial);
                tap6radials.Add(t6radial);
            }
            // OrderBy is a stable sort, so radials with equal azimuths keep their order from the E
            // file; both lists are sorted by the same key.
            Tap6Radials = tap6radials.OrderBy(v => v.Azimuth_deg).ToList();
            TopoStep = topoStep;
            return new RadialStudyJobParameters(radials.OrderBy(v => v.Azimuth_deg).ToList(), studyPointStep);
        }
    }
}
