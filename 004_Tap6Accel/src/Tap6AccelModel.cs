/*
 * Loads one numbered task from an install folder and builds everything a study run needs: extents,
 * elevation and land-cover sources, path pre- and post-processors, and the combined
 * StudyJobParameters. ReadTaskFile must succeed before Initialize, which reads the loaded task.
 * Both methods report failures through the status reporter and return false instead of throwing.
 * Initialize first sets TopoExtent and StudyExtent by task type, then builds the sources and
 * processors that read those extents, and packs them into the job parameters last.
 */
using System;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Tap6Compatibility;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Study.SurfaceFeatures;
using System.IO;
using System.Collections.Generic;
using MitaTia.Tap7.Study.Contour;

namespace Tap6Accel
{
    class Tap6AccelModel
    {
        Tap6Task _tap6Task;
        Tap6SwDefaultsIni _swDefaults;
        private readonly GeoModule _gm;
        private readonly Tap6AccelCmdLine _cmdLine;
        private readonly IAccelModelStatusReporter _statusReporter;

        /// <summary>
        /// Takes the task id from the command line, whose default of -1 is rejected later by
        /// GetTaskFilename.
        /// </summary>
        [Obsolete]
        public Tap6AccelModel(Tap6AccelCmdLine cmdLine, IAccelModelStatusReporter statusReporter, GeoModule gm)
        {
            _cmdLine = cmdLine;
            _statusReporter = statusReporter;
            _gm = gm;
            TaskId = cmdLine.TaskId;
        }

        public Tap6AccelModel(int taskId, Tap6AccelCmdLine cmdLine, IAccelModelStatusReporter statusReporter, GeoModule gm)
        {
            _cmdLine = cmdLine;
            _statusReporter = statusReporter;
            _gm = gm;
            TaskId = taskId;
        }

        public IAccelModelStatusReporter StatusReporter { get { return _statusReporter; } }

        public int TaskId { get; private set; }

        public Tap6Task Task { get { return _tap6Task; } }

        public Tap6SwDefaultsIni SwDefaults { get { return _swDefaults; } }

        public Tap6RadialStudyParameters RadialParams { get; private set; }

        public Tap6TileStudyParameters TileParams { get; private set; }

        public IGeoBoundingBox TopoExtent { get; private set; }

        public IGeoBoundingBox StudyExtent { get; private set; }

        public StudyJobParameters StudyJobParams { get; private set; }

        public IList<string> TopoFileList { get; private set; }

        public IList<string> LulcFileList { get; private set; }

        public bool ReadTaskFile()
        {
            // Returns early once a task is loaded, so repeated calls neither re-read the file nor
            // repeat the section header.
            if (_tap6Task != null)
                return true;

            bool success = false;

            try
            {
                _statusReporter.Section("Task " + TaskId);

                _statusReporter.SetMessage("- Reading task parameters", false);

                string taskFilename = GetTaskFilename(_cmdLine);

                _tap6Task = new Tap6Task(taskFilename, _gm.SpatialReferenceFactory);

                success = true;
            }
            catch (Exception e)
            {
                // Covers the ArgumentException from GetTaskFilename and any failure constructing
                // Tap6Task. In that case _tap6Task stays null.
                _statusReporter.ReportException(e);
            }

            return success;
        }

        public bool Initialize()
        {
            bool success = false;

            try
            {
                // Reads the loaded task, so ReadTaskFile must have succeeded first; otherwise the
                // NullReferenceException is caught and reported below.
                switch (_tap6Task.TaskType)
                {
                    // The three radial-style types share one path: the topo and study extents are
                    // the same box around all radials.
                    case Tap6TaskType.RadialThreshold:
                    case Tap6TaskType.TargetThreshold:
                    case Tap6TaskType.Contour:
                        {
                            this.RadialParams = _tap6Task.RadialStudyParameters;
                            this.TopoExtent = ComputeRadialExtent(_tap6Task, this.RadialParams);
                            this.StudyExtent = TopoExtent;
                            break;
                        }
                    case Tap6TaskType.TileThreshold:
                        {
                            // For tiles the study covers only the rectangle, while the topo extent
                            // also takes in the facility location.
                            this.TileParams = _tap6Task.GetTileDefinition();
                            this.TopoExtent = ComputeTileTopoExtent(_tap6Task, this.TileParams);
                            this.StudyExtent = this.TileParams.Rectangle;
                            break;
                        }
                    default:
                        {
                            throw new Tap7Exception("Unexpected task type " + _tap6Task.TaskType);
                        }
                }

                // The steps below read TopoExtent (elevation and land-use file lists) and
                // StudyExtent (surface-feature pre-processor), so the switch must run first.
                IElevationMultiSource topoSource = CalculateTopoSource();

                LulcParameters lulcParams = CalculateLulcSource(_cmdLine);

                IStudyPathPreProcessor preProcessor = GetStudyPathPreProcessor();

                IStudyPathPostProcessor postProcessor = GetStudyPathPostProcessor();

                // The switch sets only one of RadialParams and TileParams, and
                // GetStudyJobParameters takes the topo step from whichever is non-null.
                this.StudyJobParams = GetStudyJobParameters(_tap6Task, RadialParams, TileParams, topoSource, lulcParams, preProcessor, postProcessor);

                success = true;
            }
            catch (Exception e)
            {
                _statusReporter.ReportException(e);
            }

            return success;
        }

        private IElevationMultiSource CalculateTopoSource()
        {
            _statusReporter.SetMessage("- Calculating topo file list", false);

            IList<string> topoFileList = Tap6ElevationIndex.GetElevationFileList(this.TopoExtent, _gm.ElevationSourceFactory);

            // A null or empty file list throws here, which Initialize reports and turns into a
            // false return.
            if (topoFileList == null || topoFileList.Count <= 0)
            {
                throw new Tap7Exception("No elevation sources were found");
            }

            IElevationMultiSource topoSource = _gm.ElevationSourceFactory.CreateMultiSourceFromFiles(topoFileList);

            this.TopoFileList = topoFileList;

            return topoSource;
        }

        private LulcParameters CalculateLulcSource(Tap6AccelCmdLine cmdLine)
        {
            // Rebuilt on every call from the install folder and user. The land-use checks below
            // read it through SwDefaults.
            _swDefaults = new Tap6SwDefaultsIni(cmdLine.Tap6InstallFolder, cmdLine.Tap6User);

            LulcMultiSource lulcMultiSource = null;

            Tap6LulcLossTable lossTable = null;

            // Starts from the task's own flag. When the task asks for no land use, the method
            // skips to LulcParameters with false flags and a null source and loss table.
            bool useLulc = _tap6Task.UseLandUse;

            if (_tap6Task.UseLandUse)
            {
                List<string> allLulcFileList = new List<string>();

                // NLCD and MODIS can both be enabled; their files then share one multisource, with
                // NLCD added first. For example, 2 NLCD files and 1 MODIS file give a three-entry
                // allLulcFileList and a multisource built by two Add calls.
                if (this.SwDefaults.UseNlcd)
                {
                    _statusReporter.SetMessage("- Calculating NLCD file list", false);
                    IList<string> lulcFileList = Tap6Nlcd.GetLulcFileList(this.SwDefaults, this.TopoExtent);

                    AndersonLulcEncoding encoding = new AndersonLulcEncoding("NLCD", typeof(Nlcd2011LandCoverClassification), SwDefaults.NlcdToAnderson);

                    lulcMultiSource = AddToLulcMultiSource(null, lulcFileList, encoding, _gm.LulcSourceFactory);
                    allLulcFileList.AddRange(lulcFileList);
                }

                if (this.SwDefaults.UseModis)
                {
                    _statusReporter.SetMessage("- Calculating MODIS file list", false);

                    IList<string> lulcFileList = Tap6Modis.GetLulcFileList(this.SwDefaults, this.TopoExtent);

                    AndersonLulcEncoding encoding = new AndersonLulcEncoding("MODIS", typeof(ModisLandCover), SwDefaults.ModisToAnderson);

                    lulcMultiSource = AddToLulcMultiSource(lulcMultiSource, lulcFileList, encoding, _gm.LulcSourceFactory);
                    allLulcFileList.AddRange(lulcFileList);
                }

                // Finding no files only warns. useLulc can still be true below, and the
                // multisource then holds only empty lists.
                if( allLulcFileList.Count <= 0)
                {
                    _statusReporter.SetMessage("- No LULC sources were found", true);
                }

                // Replaces the task's flag, so a task that asks for land use runs without it when
                // neither source type is enabled.
                useLulc = SwDefaults.UseNlcd || SwDefaults.UseModis;

                if (useLulc)
                {
                    this.LulcFileList = allLulcFileList;

                    lossTable = new Tap6LulcLossTable(SwDefaults, Task.LandUseLossTemplate, Task.Fac.Transmitter.TxFrequency_MHz);
                }
                else
                {
                    _statusReporter.SetMessage("- Study specifies LULC but neither NLCD nor MODIS, which are the only supported formats", true);
                    _statusReporter.SetMessage("- You must configure land use from the TAP6 menu", true);
                    _statusReporter.SetMessage("       Configuration -> Land Use -> Use US NLCD", true);
                    _statusReporter.SetMessage("       Configuration -> Land Use -> Use MODIS International", true);
                    _statusReporter.SetMessage("- Study will run without land use", true);
                }
            }

            var lulcParams = new LulcParameters(useLulc, useLulc, lulcMultiSource, lossTable);

            return lulcParams;
        }

        private LulcMultiSource AddToLulcMultiSource(LulcMultiSource multisource, IList<string> fileList, ILulcEncoding encoding, ILulcFactory factory)
        {
            // Created lazily, so the first enabled source type gets a new multisource and the next
            // one adds to it.
            if ( multisource == null)
            {
                multisource = new LulcMultiSource();
            }

            multisource.Add(fileList, encoding, factory);
            return multisource;
        }

        private string GetTaskFilename(Tap6AccelCmdLine cmdLine)
        {
            string taskFile;

            // Rejects zero and negative ids, including the command-line default of -1.
            if (!(TaskId > 0))
            {
                string msg = string.Format("Invalid task id {0}.", this.TaskId);

                throw new ArgumentException(msg);
            }

            if (!Directory.Exists(cmdLine.Tap6InstallFolder))
            {
                string msg = string.Format("Invalid TAP6 install folder {0}.", cmdLine.Tap6InstallFolder);
                throw new ArgumentException(msg);
            }

            // The task file sits in the WORK subfolder of the install folder, named from the id by
            // Tap6Task.
            taskFile = Path.Combine(cmdLine.Tap6InstallFolder, "WORK", Tap6Task.TaskIniFilenameFromTaskId(this.TaskId));

            return taskFile;
        }

        private IGeoBoundingBox ComputeRadialExtent(Tap6Task task, Tap6RadialStudyParameters rsparams)
        {
            // Seeding with the facility location keeps the facility inside the box, even with no
            // radials. Each radial then adds its endpoint. For example, radials of 50 km at
            // azimuth 0 and 30 km at azimuth 180 stretch the box from 30 km south to 50 km north
            // of the facility.
            var boundingBox = new GeoBoundingBox(task.Fac.Location);

            foreach (IPolarVector pv in rsparams.Radials)
            {
                IWgs84Point loc = task.Fac.Location.TranslateTo(pv.Azimuth_deg, pv.Distance_m);
                boundingBox.Add(loc);
            }

            return boundingBox;
        }

        private IGeoBoundingBox ComputeTileTopoExtent(Tap6Task task, Tap6TileStudyParameters tparams)
        {
            // Two opposite corners are enough to enclose the rectangle. Adding the facility as
            // well makes the elevation file list cover it when it lies outside the tile.
            var boundingBox = new GeoBoundingBox(task.Fac.Location);

            boundingBox.Add(tparams.Rectangle.TopLeft);
            boundingBox.Add(tparams.Rectangle.BottomRight);

            return boundingBox;
        }

        private StudyJobParameters GetStudyJobParameters(Tap6Task task, Tap6RadialStudyParameters rsparams, Tap6TileStudyParameters tileDef, IElevationMultiSource elevSource, LulcParameters lulcParams, IStudyPathPreProcessor pathPreProcessor, IStudyPathPostProcessor pathPostProcessor)
        {
            // The value stays -1 only if both parameter sets are null, which Initialize's switch
            // prevents.
            double step = -1;

            if (rsparams != null)
            {
                step = rsparams.TopoStep;
            }
            else if (tileDef != null)
            {
                step = tileDef.TopoStep;
            }

            var topoParams = new TopographicParameters(step, elevSource, task.Interpolator, new ConstantValueElevationGeoRasterNoDataPolicy(0));

            StudyJobParameters studyJobParams;

            // The facility elevation is looked up with the study's interpolator and written into
            // the task before task.Fac is passed to StudyJobParameters below, so this must stay
            // ahead of that constructor.
            if (task.CalcElevationMode)
            {
                var elevation_m_amsl = elevSource.Lookup_m(task.Fac.Location, topoParams.ElevationInterpolator);
                task.SetFacElevation(elevation_m_amsl);
            }

            studyJobParams = new StudyJobParameters(topoParams, lulcParams, task.PropagationModel, task.PropagationModelParameters, task.Fac, task.Mob, task.StudyPointFilter, pathPreProcessor, pathPostProcessor);

            return studyJobParams;
        }

        private IStudyPathPreProcessor GetStudyPathPreProcessor()
        {
            return GetStudyPathPreProcessorForSurfaceFeatures();
        }

        private IStudyPathPreProcessor GetStudyPathPreProcessorForSurfaceFeatures()
        {
            // Tasks without obstructions get a NullStudyPathPreProcessor, and no shapefile
            // conversion runs.
            if (!Task.UseObstructions)
                return new NullStudyPathPreProcessor();

            var tap7SurfaceFeatureShapefileNameList = new List<string>();

            // Each obstruction DBF is converted to a shapefile whose name comes from the same
            // converter. The names are collected so the surface-feature source opens all of them
            // together.
            foreach (string tap6ObstructionDbfName in Task.ObstructionFileList)
            {
                string tap7SurfaceFeatureShapefileName = Tap6SurfaceFeatureToShapefileConverter.Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(tap6ObstructionDbfName);

                string msg = string.Format("Creating surface feature shapefile: {0}", tap7SurfaceFeatureShapefileName);
                _statusReporter.SetMessage(msg, false);

                Tap6SurfaceFeatureToShapefileConverter.Convert(tap6ObstructionDbfName, true, _gm.SpatialReferenceFactory);

                tap7SurfaceFeatureShapefileNameList.Add(tap7SurfaceFeatureShapefileName);
            }

            var sfs = _gm.SurfaceFeatureSourceFactory.CreateSource();

            sfs.Create(tap7SurfaceFeatureShapefileNameList );

            // Receives StudyExtent, so Initialize must set that before calling this.
            var preProcessor = new SurfaceFeatureStudyPathPreProcessor(sfs, this.StudyExtent);

            return preProcessor;
        }

        private IStudyPathPostProcessor GetStudyPathPostProcessor()
        {
            return GetStudyPathPostProcessorForContours();
        }

        private IStudyPathPostProcessor GetStudyPathPostProcessorForContours()
        {
            IStudyPathPostProcessor pathPostProcessor;

            // Only contour tasks get a post-processor, built from the contour field in dBu and the
            // contour fraction. Every other type gets NullStudyPathPostProcessor.
            if( Task.TaskType == Tap6TaskType.Contour)
            {
                pathPostProcessor = new ContourStudyPathPostProcessor(Task.ContourField_dBu, Task.ContourFraction);
            }
            else
            {
                pathPostProcessor = new NullStudyPathPostProcessor();
            }

            return pathPostProcessor;
        }
    }
}
