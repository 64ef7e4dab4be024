/*
 * Assembles StudyJobParameters for a coverage study from a task file and a software-defaults INI.
 * ReadTaskFile must run before Initialize, which reads Task straight away. Initialize picks radial
 * or tile parameters by task type and derives the terrain and study extents. It then builds the
 * elevation source, the land-use sources and loss table, a surface-feature pre-processor and a
 * contour post-processor, and bundles them with the task's model settings. Each intermediate
 * result is kept in a public property.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Contour;
using MitaTia.Tap7.Study.SurfaceFeatures;
using MitaTia.Tap7.Tap6Compatibility.SurfaceFeatures;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class Tap6CoverageStudy
    {
        /// <summary>
        /// Supplies the spatial-reference, elevation, land-use and surface-feature factories used
        /// throughout the study setup.
        /// </summary>
        private readonly GeoModule _gm;
        private readonly string _taskFilename;
        private readonly string _swdefaultsIniFilename;

        /// <summary>
        /// Only stores its arguments; no file is read until ReadTaskFile and Initialize run.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2", Justification = "Okay not to verify"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public Tap6CoverageStudy(string taskFilename, string swdefaultsIniFilename, GeoModule gm)
        {
            _gm = gm;
            _taskFilename = taskFilename;
            _swdefaultsIniFilename = swdefaultsIniFilename;
        }

        public Tap6Task Task { get; private set; }

        public Tap6SwDefaultsIni SwDefaults { get; private set; }

        public Tap6RadialStudyParameters RadialParams { get; private set; }

        public Tap6TileStudyParameters TileParams { get; private set; }

        public IGeoBoundingBox TopoExtent { get; private set; }

        public IGeoBoundingBox StudyExtent { get; private set; }

        public StudyJobParameters StudyJobParams { get; private set; }

        public IList<string> TopoFileList { get; private set; }

        public IList<string> LulcFileList { get; private set; }

        public bool ReadTaskFile()
        {
            // A second call keeps the existing Task. Both this method and Initialize return true
            // on every path, so failures surface as exceptions.
            if (Task != null) return true;   // already read
            Task = new Tap6Task(_taskFilename, _gm.SpatialReferenceFactory);
            return true;
        }

        public bool Initialize()
        {
            // Task types outside these four cases leave both parameter sets and both extents null.
            switch (Task.TaskType)
            {
                case Tap6TaskType.RadialThreshold:
                case Tap6TaskType.TargetThreshold:
                case Tap6TaskType.Contour:
                    // Only RadialParams is set here and TileParams stays null, which is how
                    // GetStudyJobParameters picks the terrain step.
                    RadialParams = Task.RadialStudyParameters;
                    TopoExtent = ComputeRadialExtent(Task, RadialParams);
                    StudyExtent = TopoExtent;
                    break;
                case Tap6TaskType.TileThreshold:
                    TileParams = Task.GetTileDefinition();
                    // The terrain extent covers the facility as well as the tile, while the study
                    // extent is the tile alone.
                    TopoExtent = ComputeTileTopoExtent(Task, TileParams);
                    // NOTE: need to align tile study rectangle with source resolution; segment splitter will/should gobble
                    StudyExtent = TileParams.Rectangle;
                    break;
            }

            // We have a study extent now, so we can initialize the elevation source
            var elev = CalculateTopoSource();
            // Also loads SwDefaults, so that property stays null until Initialize runs.
            var lulcParams = CalculateLulcSource();

            var preProcessor = GetStudyPathPreProcessor();
            var postProcessor = GetStudyPathPostProcessor();

            StudyJobParams = GetStudyJobParameters(Task, RadialParams, TileParams, elev, lulcParams, preProcessor, postProcessor);
            return true;
        }

        private IElevationMultiSource CalculateTopoSource()
        {
            var elevationFileList = Tap6ElevationIndex.GetElevationFileList(TopoExtent, _gm.ElevationSourceFactory);
            // If no elevation file covers the terrain extent, the study is aborted with
            // Tap7Exception.
            if (elevationFileList.Count <= 0)
            {
                throw new Tap7Exception("No elevation sources were found");
            }
            var elevationSource = _gm.ElevationSourceFactory.CreateMultiSourceFromFiles(elevationFileList);
            // Assigned only after the multi-source is created, so a failed creation leaves it
            // unset.
            TopoFileList = elevationFileList;
            return elevationSource;
        }

        private LulcParameters CalculateLulcSource()
        {
            SwDefaults = new Tap6SwDefaultsIni(_swdefaultsIniFilename);

            LulcMultiSource lulcSource = null;
            Tap6LulcLossTable lulcTable = null;
            // With land use off this stays false, and both the source and the loss table stay
            // null.
            var useLulcSource = Task.UseLandUse;

            if (Task.UseLandUse)
            {
                var multiFileList = new List<string>();
                // NLCD files go in first and MODIS files are appended to the same multi-source;
                // either product may be turned off.
                if (SwDefaults.UseNlcd)
                {
                    var nlcdFileList = Tap6Nlcd.GetLulcFileList(SwDefaults, TopoExtent);
                    lulcSource = AddToLulcMultiSource(null, nlcdFileList, new NlcdLulcEncoding(), _gm.LulcSourceFactory);
                    multiFileList.AddRange(nlcdFileList);
                }
                if (SwDefaults.UseModis)
                {
                    var modisVegFileList = Tap6Modis.GetLulcFileList(SwDefaults, TopoExtent);
                    lulcSource = AddToLulcMultiSource(lulcSource, modisVegFileList, new ModisLulcEncoding(), _gm.LulcSourceFactory);
                    multiFileList.AddRange(modisVegFileList);
                }
                // Thrown when land use is requested but neither product is enabled or both file
                // lists are empty.
                if (multiFileList.Count <= 0)
                {
                    throw new Tap7Exception("No LULC sources found");
                }
                // ReSharper disable once InconsistentNaming
                useLulcSource = SwDefaults.UseNlcd || SwDefaults.UseModis;
                if (useLulcSource)
                {
                    LulcFileList = multiFileList;
                    // The loss table combines the defaults, the task's loss template and the
                    // transmitter frequency in MHz.
                    lulcTable = new Tap6LulcLossTable(SwDefaults, Task.LandUseLossTemplate, Task.Fac.Transmitter.TxFrequency_MHz);
                }
            }
            var lulcParams = new LulcParameters(useLulcSource, useLulcSource, lulcSource, lulcTable);
            return lulcParams;
        }

        private LulcMultiSource AddToLulcMultiSource(LulcMultiSource multisource, IList<string> fileList, ILulcEncoding encoding, ILulcFactory factory)
        {
            // Created on first use, and later calls append to the same instance.
            if (multisource == null)
            {
                multisource = new LulcMultiSource();
            }
            multisource.Add(fileList, encoding, factory);
            return multisource;
        }

        /// <summary>
        /// The box starts at the facility and grows to each radial's end point. For example, 50 km
        /// radials at 0° and 90° give a box from the facility to 50 km north and 50 km east.
        /// </summary>
        private IGeoBoundingBox ComputeRadialExtent(Tap6Task task, Tap6RadialStudyParameters rsparams)
        {
            var gbb = new GeoBoundingBox(task.Fac.Location);
            foreach (var radial in rsparams.Radials)
            {
                var pt = task.Fac.Location.TranslateTo(radial.Azimuth_deg, radial.Distance_m);
                gbb.Add(pt);
            }
            return gbb;
        }

        private IGeoBoundingBox ComputeTileTopoExtent(Tap6Task task, Tap6TileStudyParameters tparams)
        {
            // Including the facility keeps the straight path from it to any tile point inside the
            // box, so terrain is available along the whole profile.
            var gbb = new GeoBoundingBox(task.Fac.Location);
            gbb.Add(tparams.Rectangle.TopLeft);
            gbb.Add(tparams.Rectangle.BottomRight);
            return gbb;
        }

        private StudyJobParameters GetStudyJobParameters(Tap6Task task, Tap6RadialStudyParameters rsparams, Tap6TileStudyParameters tileDef,
            IElevationMultiSource elevSource, LulcParameters lulcParams, IStudyPathPreProcessor pathPreProcessor, IStudyPathPostProcessor pathPostProcessor)
        {
            // The value -1 remains only when neither parameter set exists, and radial parameters
            // take precedence over tile ones.
            double topoStep = -1;
            if (rsparams != null)
            {
                topoStep = rsparams.TopoStep;
            }
            else if (tileDef != null)
            {
                topoStep = tileDef.TopoStep;
            }
            var tp = new TopographicParameters(topoStep, elevSource, task.Interpolator, new ConstantValueElevationGeoRasterNoDataPolicy(0.0));
            // The facility elevation is looked up with the task's interpolator and stored in the
            // task before task.Fac is handed to StudyJobParameters.
            if (task.CalcElevationMode)
            {
                // NOTE: we know we read the elevation from the correct product at facility coord
                var elev = elevSource.Lookup_m(task.Fac.Location, tp.ElevationInterpolator);
                task.SetFacElevation(elev);
            }
            var sjp = new StudyJobParameters(tp, lulcParams, task.PropagationModel, task.PropagationModelParameters, task.Fac, task.Mob, task.StudyPointFilter, pathPreProcessor,
                pathPostProcessor);
            return sjp;
        }

        private IStudyPathPreProcessor GetStudyPathPreProcessor()
        {
            return GetStudyPathPreProcessorForSurfaceFeatures();
        }

        private IStudyPathPreProcessor GetStudyPathPreProcessorForSurfaceFeatures()
        {
            // Without obstructions no files are converted and the null pre-processor is used.
            if (!Task.UseObstructions) return new NullStudyPathPreProcessor();
            var shapefileList = new List<string>();
            foreach (var tap6DbfName in Task.ObstructionFileList)
            {
                // Each Tap6 DBF is converted to a shapefile, and the derived name is collected in
                // task order for the surface-feature source.
                var tap7Filename = Tap6SurfaceFeatureToShapefileConverter.Tap7ShapefileNameFromTap6SurfaceFeatureDbfName(tap6DbfName);
                Tap6SurfaceFeatureToShapefileConverter.Convert(tap6DbfName, true, _gm.SpatialReferenceFactory);
                shapefileList.Add(tap7Filename);
            }
            var surfaceFeatureSource = _gm.SurfaceFeatureSourceFactory.CreateSource();
            surfaceFeatureSource.Create(shapefileList);
            // Surface features are limited to StudyExtent, not the wider terrain extent.
            var processor = new SurfaceFeatureStudyPathPreProcessor(surfaceFeatureSource, StudyExtent);
            return processor;
        }

        private IStudyPathPostProcessor GetStudyPathPostProcessor()
        {
            return GetStudyPathPostProcessorForContours();
        }

        private IStudyPathPostProcessor GetStudyPathPostProcessorForContours()
        {
            IStudyPathPostProcessor processor;
            // Only contour tasks get a real post-processor, built from the task's contour field
            // strength in dBu and its contour fraction.
            if (Task.TaskType == Tap6TaskType.Contour)
            {
                processor = new ContourStudyPathPostProcessor(Task.ContourField_dBu, Task.ContourFraction);
            }
            else
            {
                processor = new NullStudyPathPostProcessor();
            }
            return processor;
        }
    }
}
