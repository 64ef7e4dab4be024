using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.IO;

using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Utility;
using Units = MitaTia.Tap7.Common.Units;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.PropagationModel.Itm;
using NLog;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.PropagationModel.Bullington;
using MitaTia.Tap7.PropagationModel.Okumura;
using MitaTia.Tap7.PropagationModel.Shadow;
using MitaTia.Tap7.PropagationModel.Egli;
using MitaTia.Tap7.PropagationModel.HataDavidson;
using MitaTia.Tap7.PropagationModel.RoundedObstacle;

namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// A chunk of data which is enough, in conjunction with a TAP 6 data set (at a particular
    /// maintenance level which is reported by the LatestRequiredMaintenanceDate property)
    /// so that we can do a TAP 6 study or contour and give the identical results.
    /// </summary>
    /// <seealso cref="Tap6TaskFileReader"/>
    public class Tap6Task
    {
        public Tap6Task(string taskIniPath, ISpatialReferenceFactory srsFactory)
        {
            if (!File.Exists(taskIniPath))
                throw new FileNotFoundException("TAP6 INI file not found");

            Log = LogManager.GetCurrentClassLogger();

            // Baseline level; SetRequiredFeatureMaintenance only ever raises this date and its
            // feature name as features are found.
            LatestRequiredMaintenanceDate = new DateTime(2014, 1, 31);
            LatestMaintenanceFeature = "TAP 6.2";

            this.NotSupportedReason      = string.Empty;
            this.IniPath                 = taskIniPath;
            TaskId = -1; // set during initializaion, if successful.

            try
            {
                read(taskIniPath, srsFactory);

            }
            catch (Exception e)
            {
                // The reason is recorded before rethrowing, but the caller never receives the
                // object, so it is only visible if the exception path is inspected while
                // debugging.
                this.NotSupportedReason = e.Message;
                throw;
            }
        }

        public string IniPath { get; private set; }
        public int TaskId { get; private set; }

        /// <summary>
        /// Our serialized effective curvature is reported in ku (TAP6's value).  Loading a 
        /// Task.ini file we have to convert to r0 = 1/ku.  Reference TAP 6.3 NEWS.txt file, 
        /// section titled "UNITS OF EFFECTIVE CURVATURE".
        /// Here we expose the value of ku raw, however.
        /// </summary>
        public double EffectiveCurvature { get; private set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'FacilityData' section.
        /// </summary>
        public IFixedFacility Fac { get; private set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'FacElMode' parameter.
        /// </summary>
        public bool CalcElevationMode { get; private set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'TASK' 'TASK DESC' field.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'TASK' 'TASK SUMMARY' field.
        /// </summary>
        public string Summary { get; set; }

        /// <summary>
        /// Sets the Fac.<see cref="Location.Elevation_m"/> data member. 
        /// Fac is otherwise difficult to modify because it's a read-only
        /// property!  And, using getters/settters is a wordy and cumbersome
        /// alternative.
        /// </summary>
        /// <param name="elevation_m">Should be relative to MSL datum.</param>
        public void SetFacElevation(double elevation_m)
        {
            IFixedFacility f = Fac;
            // A new facility replaces the old one so the location elevation and the MSL height
            // stay consistent; AGL is kept and MSL becomes elevation plus AGL, e.g. 100 m with 30
            // m AGL gives 130 m.
            Fac = new FixedFacility
                      {
                          Antenna = f.Antenna,
                          Location = new Wgs84Point(f.Location.Longitude_deg,
                                                    f.Location.Latitude_deg,
                                                    elevation_m),
                          AntennaInstallation = new AntennaInstallation
                                                    {
                                                        HeightAgl_m = f.AntennaInstallation.HeightAgl_m,
                                                        HeightMsl_m = (elevation_m +
                                                                       f.AntennaInstallation.HeightAgl_m),
                                                        Orientation_rad = f.AntennaInstallation.Orientation_rad,
                                                        ElectricalTilt_rad =
                                                            f.AntennaInstallation.ElectricalTilt_rad,
                                                        MechanicalTilt_rad =
                                                            f.AntennaInstallation.MechanicalTilt_rad,
                                                        MechanicalAzimuth_rad =
                                                            f.AntennaInstallation.MechanicalAzimuth_rad,
                                                        IsInverted = f.AntennaInstallation.IsInverted
                                                    },
                          Transmitter = f.Transmitter,
                          Description = f.Description
                      };
        }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'MobileData' section.
        /// </summary>
        public IMobileFacility Mob { get; private set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'PropagationModel' section,
        /// and, *some* propagation model parameters.  The number of supported models for this
        /// converter is quite small, and that number extends to the .PropagationModelParamters
        /// property as well.
        /// </summary>
        public IPropagationModel PropagationModel { get; private set; }

        /// <summary>
        /// Maps to the Tap6Task.IniPath 'PropagationModel' section,
        /// and, *some* propagation model parameters.  The number of supported models for this
        /// converter is quite small, and that number extends to the .<see cref="PropagationModel"/>
        /// property as well.
        /// </summary>
        public IPropagationModelParameters PropagationModelParameters { get; private set; }

        /// <summary>
        /// The ued-for-study (not just contour) types, right now, are Contour, TileThreshold and Threshold.
        /// </summary>
        public Tap6TaskType TaskType { get; private set; }


        /// <summary>
        /// Maps to the Tap6Task.IniPath 'LandUse' section.
        /// </summary>
        public bool UseLandUse { get; private set; }


        /// <summary>
        /// Maps to the Tap6Task.IniPath 'LandUse' section.
        /// </summary>
        public string LandUseLossTemplate { get; private set; }


        /// <summary>
        /// Maps to the Tap6Task.IniPath 'Obstructions' section.
        /// </summary>
        public bool UseObstructions { get; private set; }


        /// <summary>
        /// Maps to the Tap6Task.IniPath 'Obstructions' section.
        /// All filenames are guaranteed to exist at the time this data collection is created.
        /// </summary>
        public List<string> ObstructionFileList { get; private set; }


        /// <summary>
        /// True if the propagation model is deployable, and the propagation model and
        /// its parameters are available.  All of this must hold in order to return true.
        /// </summary>
        public bool IsSupported
        {
            get
            {
                // All three must hold; a deployable model whose reader threw or set nothing still
                // reports unsupported.
                bool ret = IsPropagationModelDeployable &&         // Propagation model is supported, and
                           this.PropagationModel != null &&        // Propagation model is available, and
                           PropagationModelParameters != null;     // Parameters are avaialable.
                
                return ret; 
            }
        }


        /// <summary>
        /// If the task is not supported, this string will indicate the reason.
        /// If the task is supported, this string will be empty.
        /// </summary>
        public string NotSupportedReason { get; private set; }
        

        /// <summary>
        /// See <see cref="SetRequiredFeatureMaintenance"/>
        /// for logic that sets this field.
        /// </summary>
        public DateTime LatestRequiredMaintenanceDate { get; private set; }

        /// <summary>
        /// The feature that identifies <see cref="LatestRequiredMaintenanceDate"/>.  Don't
        /// request this value unless the latter is desired value has been seen.
        /// </summary>
        public string LatestMaintenanceFeature { get; private set; }


        /// <summary>
        /// True if the selcted available propagation model is implemented and available for 
        /// point-to-point prediction (i.e., Bullington 'figure 12' is not supported).
        /// </summary>
        public bool IsPropagationModelDeployable { get; private set; }


        /// <summary>
        /// The elevation data interpolator for the task
        /// </summary>
        public IRasterInterpolator<double, float> Interpolator { get; private set; }


        /// <summary>
        /// For radial studies and contours, the study parameters, null for tile studies
        /// </summary>
        public Tap6RadialStudyParameters RadialStudyParameters
        {
            get; 
            private set;
        }


        public Tap6TileStudyParameters GetTileDefinition()
        {
            // Tile parameters exist only for tile threshold tasks; radial and contour tasks get
            // null here.
            if (TaskType != Tap6TaskType.TileThreshold)
                return null;
            return new Tap6TileStudyParameters(this);
        }


        /// <summary>
        /// Returns a study point filter which only prepares points inside the defined
        /// project area, if any (if none defined, returns all points).  
        /// </summary>
        /// <remarks> (We *cannot* simply launch this
        /// via somehow quick sections or tile bounary since none of those
        /// things are guaranteed to exist).</remarks>
        public IStudyPointFilter StudyPointFilter 
        {
            get { return _studyPointFilterFactory();  }
        }
        private Func<IStudyPointFilter> _studyPointFilterFactory;

        /// <summary>
        /// Read from the 'Quick Coverage' percent value or from the first
        /// RX Facility level.
        /// If applicable, the value will be in the interval (0..1].
        /// Otherwise, it will be set negative.
        /// </summary>
        public double ContourFraction { get; private set; }


        /// <summary>
        /// Read from the mobile data's rx field or from the first
        /// RX Facility level.
        /// </summary>
        public double ContourField_dBu { get; private set; }


        private NLog.Logger Log { get; set; }


        #region private methods


        private void read(string taskIniPath, ISpatialReferenceFactory srsFactory)
        {
            try
            {
                var ini = new IniFile();
                ini.Read(taskIniPath);                

                // Order matters: the task id must be read first so later log messages can name it,
                // and the effective curvature must be read before the propagation model because
                // every model reader copies EffectiveCurvature into its parameters.
                readTask(ini); // required]                
                readEffectiveCurvature(ini);  // required
                readFixedFacility(ini, srsFactory);  // required
                // Must follow readFixedFacility only loosely, but must come after
                // readEffectiveCurvature for the reason above.
                readPropagationModel(ini);
                readMobileFacility(ini);   // required
                readLandUse(ini);
                readObstructions(ini);
                readElevationData(ini);
                // Runs last so TaskId is already set for its log messages; a valid percent here
                // replaces the fraction readRxFacilitySection took from the first level.
                ReadQuickSection(ini);
            }
            catch (Tap6TaskFileFormatException e)
            {
                Log.Error("Tap6Task.Read: task INI format error", e);
                // Format exceptions are rethrown as they are; every other failure, such as a
                // missing key or a bad number, is wrapped so callers handle a single exception
                // type.
                throw;      
            }
            catch (Exception e)
            {
                Log.Error("Tap6Task.Read: task INI format error", e);
                throw new Tap6TaskFileFormatException("Tap6Task.Read: task INI format error", e);
            }
        }


        // Per the TAP 6.6 NEWS.txt file, the 6.6 version implemented two additional 
        // options in the ini file for exclusive boundary studies.  We read those
        // sections here but note that they are mutually exclusive.
        private void ReadQuickSection(IniFile ini)
        {
            // Default is no filtering; it stays in place whenever the boundary entry is absent,
            // disabled or incomplete.
            _studyPointFilterFactory = () => new AllStudyPointFilter();   // all files, no filters.

            IDictionary<string, string> quickSections = ini.Section("Quick Coverage");

            // Double.MinValue is negative, marking the fraction as unknown where no RX Facility
            // level gave one; percents outside (0, 100] or unparsable text leave it there.
            if (!(ContourFraction > 0)) ContourFraction = Double.MinValue;  // default = unknown or unused
            string percent;
            if (quickSections.TryGetValue("percent", out percent))
            {
                double ftmp;
                if (Double.TryParse(percent, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out ftmp))
                {
                    if (ftmp > 0 && ftmp <= 100)
                    {
                        // e.g. a percent of 50 gives 0.5 and 100 gives 1.0.
                        ContourFraction = ftmp/100.0;
                    }
                }
            }

            string tbs;
            if (!quickSections.TryGetValue("TileBoundarySHP", out tbs) || string.IsNullOrWhiteSpace(tbs))
                return;

            // Expected layout is "enabled|shapefile|feature name|field name", e.g.
            // "1|a.shp|X|NAME"; fewer than four fields silently disables the boundary.
            string[] fields = tbs.Split('|');
            if (fields.Length < 4)
                return;

            int tbe;
            // A zero or non-numeric flag disables the boundary without logging.
            if (!int.TryParse(fields[0], out tbe) || tbe == 0)
                return;

            if (string.IsNullOrWhiteSpace(fields[1]))
            {
                Log.Error("Task {0} TileBoundarySHP is enabled, but shapefile field (#1) is null or whitespace", TaskId );
                return;
            }
            if (string.IsNullOrWhiteSpace(fields[2]))
            {
                Log.Error("Task {0} TileBoundarySHP is enabled, but feature name field (#2) is null or whitespace", TaskId);
                return;
            }
            if (string.IsNullOrWhiteSpace(fields[3]))
            {
                Log.Error("Task {0} TileBoundarySHP is enabled, but feature's field-name field (#3) is null or whitespace", TaskId);
                return;
            }

            // The lambda captures fields, so each StudyPointFilter read builds a new filter from
            // the same strings; note the constructor takes the field name before the feature name.
            _studyPointFilterFactory = () => new PolygonShapefileStudyPointFilter(fields[1], fields[3], fields[2]);

            // Raised only when the boundary is actually enabled and complete.
            SetRequiredFeatureMaintenance(new DateTime(2014, 12, 1), "Bounded Tile Studies");
        }




        private void readTask(IniFile ini)
        {
            IDictionary<string, string> task = ini.Section("task");

            // task id
            TaskId = TextConverter.Convert(task["task id"], -1, "Tap6Task.ReadTask");
            // Ids of zero or below, or text that fails to convert to the -1 default, reject the
            // whole file.
            if (TaskId <= 0)
                throw new Tap6TaskFileFormatException("Tap6Task.ReadTask unexpected task id: " + task["task id"] );

            // task type
            string t = task["task type"];
            // A missing task type leaves TaskType at its default and skips reading the description
            // and summary.
            if (t == null)
                return;

            switch (t.ToUpper())
            {
                case "THRESHOLD (RADIAL)":
                    // The radial parameters are built with this object while it is still loading;
                    // only the task id and the properties read before it are set at this point.
                    RadialStudyParameters = new Tap6RadialStudyParameters(this, ini);
                    TaskType = RadialStudyParameters.IsTargetStudy ? Tap6TaskType.TargetThreshold : Tap6TaskType.RadialThreshold;
                    break;
                case "THRESHOLD (TILE)":
                    TaskType = Tap6TaskType.TileThreshold;
                    break;
                case "CONTOUR":
                    RadialStudyParameters = new Tap6RadialStudyParameters(this, ini);
                    TaskType = Tap6TaskType.Contour;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 7, 31), "Contours");
                    break;
                default:                       
                    throw new Tap6TaskFileFormatException("Tap6Task.ReadTask unsupported task type: " + t); 
            }                

            string tmp;
            if (!task.TryGetValue("task desc", out tmp))
                tmp = string.Empty;
            Description = tmp;

            if (!task.TryGetValue("task summary", out tmp))
                tmp = string.Empty;
            Summary = tmp;                     
        }


        // ELX_INT is used to switch between interpolation methods.  
        // TAP FCC (la-dee-da-style) is the default interpolator, but an
        // ELX_INT value == "closest point" causes the use of closest point elevation.
        private void readElevationData( IniFile ini )
        {
            IDictionary<string, string> ed = ini.Section("Elevation Data");

            // Trim throws if the value is missing, and read() reports that as a format error;
            // anything other than "closest point" selects the FCC interpolator.
            string clsVal = ed["ELX_INT"].Trim();
            if (clsVal.Equals("Closest point", StringComparison.OrdinalIgnoreCase))
            {
                Interpolator = new ElevationClosestPointInterpolator();
            }
            else
            {
                Interpolator = new ElevationFccInterpolator();
            }
        }



        // TAP 7 is always using a 'true' orignal ITU-specification k-factor;
        // its 'effective curvature' is r0, not ku.  ku != r0 .
        // Tap 6, however uses r0 = 1/ku.   The raw ku value is read here.
        private void readEffectiveCurvature( IniFile ini )
        {
            IDictionary<string, string> ec = ini.Section("eff curvature");
            // The raw ku value is kept; 1.333 is used when the value cannot be converted.
            EffectiveCurvature = TextConverter.Convert(ec["k-value"], 1.333, "Tap6Task.ReadEffectiveCurvature");
        }



        /// <summary>
        /// Reads a TAP6 FCC (for ULS service) fixed-facility value into an IFixedFacility.
        /// </summary>
        /// <param name="ini">A loaded INI file, which will be queried for the facility data section.</param>
        /// <param name="srsFactory"> The use-for-the-study </param>
        private void readFixedFacility( IniFile ini, ISpatialReferenceFactory srsFactory)
        {
            var tmp = new FixedFacility();
            IDictionary<string, string> ff = ini.Section("facility data");

            var ffElvation = TextConverter.Convert(ff["fac_elv"], -1.0, "Tap6Task.ReadFixedFacility");
            var ffElvationUnits = ff["fac_elvun"];
            var ffElevationM = ffElvation * Units.Length.GetToMetersConversion(ffElvationUnits);
            // Rounded to SignificantDigits (4) decimal places after unit conversion, e.g. 100 ft
            // becomes 30.48 m.
            ffElevationM = Math.Round(ffElevationM, SignificantDigits);

            var ffLatitude  = TextConverter.Convert(ff["declat"], -1.0, "Tap6Task.ReadFixedFacility");
            var ffLongitude = TextConverter.Convert(ff["declon"], -1.0, "Tap6Task.ReadFixedFacility");
            var ffDatum     = ff["FAC_DATUM"];

            if (srsFactory == null)
            {
                // this branch does not convert datums to WGS84 and so forth
                tmp.Location = new Wgs84Point(ffLongitude, ffLatitude);                     
            }
            else
            {
                // Converts the facility datum to WGS84; the branch above takes the coordinates as
                // WGS84 without converting them.
                tmp.Location = Tap6FixedFacilityLocation.CreateWgs84Point(srsFactory, ffLatitude, ffLongitude, ffDatum);
            }
            // Elevation is set after the point is created because the datum conversion above takes
            // no elevation.
            tmp.Location.Elevation_m = ffElevationM;
            var installation = new AntennaInstallation();
            tmp.AntennaInstallation = installation;

            var antAgl = TextConverter.Convert(ff["tx_a1agl"], -1.0, "Tap6Task.ReadFixedFacility");
            var antAglUn = ff["tx_a1aglun"];
            antAgl *= Units.Length.GetToMetersConversion(antAglUn);
            antAgl = Math.Round(antAgl, SignificantDigits);

            // actually this is a field name and can be either height MSL or AGL.
            string antennaHeightField;
            // When the mode is "msl" the height field holds an MSL height, and AGL is derived from
            // it; e.g. 150 m MSL at a ground elevation of 100 m gives 50 m AGL. Any other or
            // missing mode treats it as AGL.
            if (ff.TryGetValue("tx_a1elmod", out antennaHeightField) && antennaHeightField.Equals("msl", StringComparison.OrdinalIgnoreCase))
            {
                installation.HeightMsl_m = antAgl;
                installation.HeightAgl_m = antAgl - tmp.Location.Elevation_m;
            }
            else
            {
                installation.HeightAgl_m = antAgl;
                installation.HeightMsl_m = antAgl + tmp.Location.Elevation_m;
            }

            var antOrien = TextConverter.Convert(ff["tx_a1orien"], 0.0, "Tap6Task.ReadFixedFacility");
            var antEtlt = TextConverter.Convert(ff["tx_a1etilt"], 0.0, "Tap6Task.ReadFixedFacility");
            var antMtlt = TextConverter.Convert(ff["tx_a1mtilt"], 0.0, "Tap6Task.ReadFixedFacility");
            var antMdir = TextConverter.Convert(ff["tx_a1mdir"], 0.0, "Tap6Task.ReadFixedFacility");
            installation.Orientation_rad        = antOrien.DegToRad();
            installation.ElectricalTilt_rad     = antEtlt.DegToRad();
            installation.MechanicalTilt_rad     = antMtlt.DegToRad();
            installation.MechanicalAzimuth_rad  = antMdir.DegToRad();
            installation.IsInverted          = TextConverter.Convert(ff["tx_a1invrt"], false, "Tap6Task.ReadFixedFacility");

            var tx = new Transmitter();
            tmp.Transmitter = tx;
            var txer = TextConverter.Convert(ff["tx_a1erp"], -1.0, "Tap6Task.ReadFixedFacility");
            var erpun = ff["tx_a1erpun"];

            // Tap 7's transmitter assumes that ERP or EIRP is in dBm...
            tx.TxErp_dBm = Units.Power.ConvertPower(txer, erpun, "dBm");
            tx.TxErp_dBm = Math.Round(tx.TxErp_dBm, SignificantDigits);
            tx.TxFrequency_MHz = TextConverter.Convert(ff["tx_freqmhz"], -1.0, "Tap6Task.ReadFixedFacility");
            var txgain = TextConverter.Convert(ff["tx_a1gain"], -1.0, "Tap6Task.ReadFixedFacility");
            var txunits = ff["tx_a1gnun"];

            // Uses IniPath, so the constructor must set IniPath before read runs.
            tmp.Antenna = Tap6Antenna.FromTaskIni(IniPath, txgain, txunits, installation);
            tmp.Description = ff["FAC_DESC"];
            this.Fac = tmp;

            // Only the exact text "calc", ignoring case, turns calculated-elevation mode on.
            CalcElevationMode = string.Equals(ff["fac_elmode"], "calc", StringComparison.OrdinalIgnoreCase);
        }


        private void readPropagationModel( IniFile ini )
        {
            IDictionary<string, string> prop = ini.Section("Propagation Model");

            // Missing model key throws; the names are matched in lowercase, so the file's case
            // does not matter.
            switch (prop["model"].ToLower())
            {
                case "longley-rice":
                    readLongelyRice(prop);
                    IsPropagationModelDeployable = true;
                    break;
                // Deployability for Bullington is set inside readBullington because it depends on
                // the loss mode.
                case "bullington":
                    readBullington(prop);
                    break;
                case "okumura":
                    readOkumura(prop);
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2014, 10, 1), "Okumura Propagation");
                    break;
                case "shadow":
                    readShadow();
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 2, 28), "Shadow Propagation");
                    break;
                case "shadow - fixed angle":
                    readShadowFixedAngle();
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 2, 28), "Shadow (Fixed Angle)");
                    break;
                case "egli":
                    readEgli();
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 2, 28), "Egli Propagation");
                    break;
                case "hata/davidson":
                    readHataDavidson(prop);
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 5, 31), "Hata/Davidson");
                    break;
                case "rounded obstacle":
                    readRoundedObstacle(prop);
                    IsPropagationModelDeployable = true;
                    SetRequiredFeatureMaintenance(new DateTime(2015, 2, 28), "Rounded Obstacle");
                    break;
                default:
                    throw new Tap6TaskFileFormatException("Unsupported propagation model");
            }
        }


        private void readRoundedObstacle(IDictionary<string, string> propModelSection)
        {
            string s;
            if (!propModelSection.TryGetValue("RO_AMODE", out s))
                throw new Tap6TaskFileFormatException("RO loss mode missing");

            // Obstacle resolution is required and read before the mode text is checked.
            var rolm = getLengthSetting_m("RO_OBRES", "RO_OBRESUN", propModelSection);

            RoLossMode lossMode;
            switch (s.ToLower())
            {
                case "figure 9.9":
                    lossMode = RoLossMode.TapDefault;
                    break;
                case "diffraction":
                    lossMode = RoLossMode.Diffraction;
                    break;
                case "minimum":
                    lossMode = RoLossMode.Minimum;
                    break;
                case "maximum":
                    lossMode = RoLossMode.Maximum;
                    break;
                case "scatter":
                    lossMode = RoLossMode.Scatter;
                    break;
                default:
                    throw new Tap6TaskFileFormatException("Unknown RO loss mode");
            }

            PropagationModel = new RoPropagationModel();
            PropagationModelParameters = new RoPropagationModelParameters
                                             {EffectiveCurvature = EffectiveCurvature, LossMode = lossMode, ObstacleResolution_m = rolm};
        }


        private void readHataDavidson(IDictionary<string, string> propModelSection)
        {
            string s;
            if (!propModelSection.TryGetValue("area_cor", out s))
                throw new Tap6TaskFileFormatException("HD area correction missing");

            HdCorrectionOption areaCorrection;
            // Any missing or unknown area correction throws rather than falling back to a default.
            switch (s.ToUpper())
            {
                case "URBAN-LARGE":
                    areaCorrection = HdCorrectionOption.UrbanLarge;
                    break;
                case "URBAN-MEDIUM":
                    areaCorrection = HdCorrectionOption.UrbanMedium;
                    break;
                case "SUBURBAN":
                    areaCorrection = HdCorrectionOption.Suburban;
                    break;
                case "OPEN":
                    areaCorrection = HdCorrectionOption.Open;
                    break;
                case "QUASI-OPEN":
                    areaCorrection = HdCorrectionOption.QuasiOpen;
                    break;
                default:
                    throw new Tap6TaskFileFormatException("Unknown HD area correction");
            }

            PropagationModel = new HdPropagationModel();
            PropagationModelParameters = new HdPropagationModelParameters
                                             {EffectiveCurvature = EffectiveCurvature, CorrectionOption = areaCorrection};
        }

        private void readEgli()
        {
            PropagationModel = new EgPropagationModel();
            PropagationModelParameters = new EgPropagationModelParameters {EffectiveCurvature = EffectiveCurvature};
        }

        private void readShadow()
        {
            PropagationModel = new ShPropagationModel();
            PropagationModelParameters = new ShPropagationModelParameters {EffectiveCurvature = EffectiveCurvature};
        }

        private void readShadowFixedAngle()
        {
            PropagationModel = new SfPropagationModel();
            PropagationModelParameters = new SfPropagationModelParameters { EffectiveCurvature = EffectiveCurvature };
        }



        private void readOkumura(IDictionary<string, string> propModelSection)
        {
            PropagationModel = new OkPropagationModel();
            var pm = new OkPropagationModelParameters {EffectiveCurvature = EffectiveCurvature};
            // Unlike Hata/Davidson, a missing area_cor or orient_cor key throws a dictionary
            // lookup error, which read() wraps.
            switch (propModelSection["area_cor"].ToUpper())
            {
                case "URBAN-LARGE":
                    pm.AreaType = OkAreaType.UrbanLarge;
                    break;
                case "URBAN-MEDIUM":
                    pm.AreaType = OkAreaType.UrbanMedium;
                    break;
                case "SUBURBAN":
                    pm.AreaType = OkAreaType.Suburban;
                    break;
                case "OPEN":
                    pm.AreaType = OkAreaType.Open;
                    break;
                case "QUASI-OPEN":
                    pm.AreaType = OkAreaType.QuasiOpen;
                    break;
                case "NO CORRECTION":
                    pm.AreaType = OkAreaType.Undefined;
                    break;
                default:
                    throw new Tap6TaskFileFormatException("Unknown OK area correction");
            }
            switch (propModelSection["orient_cor"].ToUpper())
            {
                case "ACROSS PATH":
                    pm.StreetType = OkStreetType.AcrossPath;
                    break;
                case "ALONG PATH":
                    pm.StreetType = OkStreetType.AlongPath;
                    break;
                case "NO CORRECTION":
                    pm.StreetType = OkStreetType.Undefined;
                    break;
                default:
                    throw new Tap6TaskFileFormatException("Unknown OK area correction");
            }
            pm.AveragePathSlope     = okCorrectionSetting("slope_cor", propModelSection);
            pm.IsolatedRidges       = okCorrectionSetting("ridges_cor", propModelSection);
            pm.LocationOnHills      = okCorrectionSetting("hilloc_cor", propModelSection);
            pm.MixedLandSea         = okCorrectionSetting("lndsea_cor", propModelSection);
            pm.RollingHills         = okCorrectionSetting("rolhil_cor", propModelSection);
            pm.PercentOfLocations   = okCorrectionSetting("locs_cor", propModelSection);
            pm.DistanceFromRx_m     = getLengthSetting_m("hil_dist", "hil_distun", propModelSection);
            pm.LocationPercentage   = double.Parse(propModelSection["locs_prcnt"], CultureInfo.InvariantCulture);
            // Kept as a percent for LocationPercentage and also divided by 100 for
            // LocationFraction, e.g. 50 gives 0.5.
            pm.LocationFraction     = pm.LocationPercentage/100.0;  // the location value is a percent: normalize it
            pm.SeaLevelElevation_m  = getLengthSetting_m("lndse_el", "lndse_elun", propModelSection);
            this.PropagationModelParameters = pm;   
        }


        private bool okCorrectionSetting(string key, IDictionary<string,string> propModelSection)
        {            
            var s = propModelSection[key];
            // Any value other than "NO CORRECTION", in any case, turns the correction on; a
            // missing key throws instead of defaulting.
            bool ret = !string.Equals(s, "NO CORRECTION", StringComparison.OrdinalIgnoreCase);
            return ret;
        }



        private double getLengthSetting_m(string distKey, string unitsKey, IDictionary<string, string> section)
        {
            string s;
            if (!section.TryGetValue(distKey, out s))
                throw new Tap6TaskFileFormatException("Missing distance key " + distKey);
            double dist;
            if (!double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out dist))
                throw new Tap6TaskFileFormatException("Error parsing distance |" + s + "| from key " + distKey);

            string u;
            if (!section.TryGetValue( unitsKey, out u))
                throw new Tap6TaskFileFormatException("Missing distance units key " + unitsKey);

            // No range check: negative or zero distances pass through and are only scaled, e.g. 2
            // with a kilometre unit gives 2000.
            double ret = dist * Units.Length.GetToMetersConversion(u);

            return ret;                                   
        }


        private void readBullington( IDictionary<string, string> propModelSection )
        {
            // Set first so every branch except "figure 12" is deployable; that branch leaves
            // PropagationModel null, so IsSupported is false.
            IsPropagationModelDeployable = true;

            // The same min_dist value serves as a distance for "min distance" and as a height for
            // "obstacle peaks"; both are converted to meters by the unit in mindistun.
            var bulmd = getLengthSetting_m("min_dist", "mindistun", propModelSection );

            double elCur = EffectiveCurvature;

            switch (propModelSection["loss_mode"].ToLower())
            {
                case "min distance":
                    PropagationModel = new BuMinDistancePropagationModel();
                    PropagationModelParameters = new BuMinDistancePropagationModelParameters {EffectiveCurvature = elCur, MinimumDistance_m = bulmd};
                    break;
                case "obstacle peaks":
                    PropagationModel = new BuObstaclePeaksPropagationModel();
                    PropagationModelParameters = new BuObstaclePeaksPropagationModelParameters
                                                     {EffectiveCurvature = elCur, MinimumHeight_m = bulmd};
                    break;
                case "figure 12":
                    IsPropagationModelDeployable = false;
                    break;
                // Any unrecognized loss_mode falls through to the inflection model instead of
                // throwing, unlike the other models' readers.
                default: // inflection, including -1 value
                    PropagationModel = new BuInflectionPropagationModel();
                    PropagationModelParameters = new BuInflectionPropagationModelParameters {EffectiveCurvature = elCur};
                    break;
            }
            
        }


        private void readLongelyRice( IDictionary<string, string> propModelSection )
        {
            var pp = new LrPropagationModelParameters();
            pp.Description = propModelSection["LR_DESC"];
            pp.Notes = propModelSection["LR_NOTES"];
            // Only a lowercase leading 'h' selects horizontal polarization; "H..." counts as
            // vertical, and an empty value throws, which read() wraps as a format error.
            pp.HorizontalPolarization = propModelSection["POLARIZ"][0] == 'h';
            pp.SurfaceRefractivity    = Double.Parse( propModelSection["SUR_REFRAC"], CultureInfo.InvariantCulture );
            pp.SeaLevelRefractivity   = Double.Parse( propModelSection["SEA_REFRAC"], CultureInfo.InvariantCulture );
            // Longley-Rice reads its own EFF_CURV value and ignores the [eff curvature] k-value
            // that every other model is given.
            pp.EffectiveCurvature     = Double.Parse( propModelSection["EFF_CURV"], CultureInfo.InvariantCulture );
            pp.SoilPermitivity        = Double.Parse( propModelSection["REL_PERMIT"], CultureInfo.InvariantCulture );
            pp.SoilConductivity       = Double.Parse( propModelSection["CONDUCTIVI"], CultureInfo.InvariantCulture );
            // CLIM_CODE is cast without a range check, so an unknown integer becomes an unnamed
            // enum value rather than an error.
            pp.ClimateCode            = (LrClimateCode) Enum.ToObject(typeof (LrClimateCode), Int32.Parse(propModelSection["CLIM_CODE"]));

            var mgmvar = Int32.Parse(propModelSection["LR_MDVAR"]);

            pp.VariabilityMode          = GetVariabilityMode( mgmvar );
            pp.VariabilityModeOptions   = GetVariabilityModeOptions( mgmvar );

            pp.LocationVariability  = Double.Parse(propModelSection["LR_VARLOC"], CultureInfo.InvariantCulture);
            pp.LocationVariability  = percentToFraction(pp.LocationVariability); 

            pp.TimeVariability      = Double.Parse(propModelSection["LR_VARTIM"], CultureInfo.InvariantCulture);
            pp.TimeVariability      = percentToFraction(pp.TimeVariability);

            pp.SituationVariability = Double.Parse(propModelSection["LR_VARSIT"], CultureInfo.InvariantCulture );
            pp.SituationVariability = percentToFraction(pp.SituationVariability);

            
            PropagationModelParameters = pp;
            PropagationModel           = new LrPropagationModel();
        }

        private double percentToFraction( double d )
        {
            // Values above 1 are taken as percents and values at or below 1 as fractions already,
            // so 50 becomes 0.5 while 0.5 stays 0.5; a percent of exactly 1 would be kept as 1.0,
            // not 0.01.
            if (d > 1.0)
                d /= 100.0;  // cannot be equal to exactly '1.0'
            return d;
        }


        private void readMobileFacility( IniFile ini )
        {
            // Technically mobile is the first class of object; if mobile data is missing, 
            // then it's an rx facility, which is a (mobile) subclass.
            if (ini.SectionNames.Contains("Mobile Data"))
            {
                IDictionary<string, string> mobile = ini.Section("Mobile Data");
                readMobileDataSection(mobile);
            }
            else
            {
                if (ini.SectionNames.Contains("RX Facility"))
                {
                    IDictionary<string, string> rxf = ini.Section("RX Facility");
                    readRxFacilitySection(rxf);
                }
            }
        }



        private void readMobileDataSection( IDictionary<string, string> section )
        {
            var tmp = new MobileFacility();

            // optional description (if present, override whatever Description is currently set to).
            string desc;
            if (section.TryGetValue("mo_desc", out desc))
            {
                // This replaces the task description read earlier by readTask, because the mobile
                // facility is read after the task section.
                Description = desc;
            }


            var txf = new Transmitter();
            tmp.Transmitter = txf;

            double mobAgl   = TextConverter.Convert(section["TX_A1AGL"], -1.0, "Tap6Task.ReadMobileFacility.ReadMobileDataSection");
            var mobAglUnit  = section["TX_A1AGLUN"];
            double d        = mobAgl * Units.Length.GetToMetersConversion(mobAglUnit);
            d               = Math.Round(d, SignificantDigits);
            tmp.Height_m    = d;
            string tmpReference = section["MOB_RXREF"];
            tmp.IsAglReferencedHeight = string.Equals("agl", tmpReference, StringComparison.OrdinalIgnoreCase);


            this.Mob = tmp;

            ContourField_dBu = TextConverter.Convert(section["RX_A1FLD"], -1.0, "Tap6Task.ReadMobileFacility.ReadMobileDataSection");
            var whatUnits = section["RX_A1FLDUN"];
            // Only dBu is accepted; the value has already been stored in ContourField_dBu before
            // this check throws.
            if (!string.Equals("dBu", whatUnits, StringComparison.OrdinalIgnoreCase))
                throw new Tap6TaskFileFormatException("Rx field units (RX_A1FLDUN) must be dBu: " + whatUnits);
            
        }



        private void readRxFacilitySection(IDictionary<string, string> section)
        {
            var tmp = new MobileFacility {Transmitter = new Transmitter()};

            string mobAgl = section["Antenna Height"];
            // Splits on single spaces, so double spaces or extra words change the field count and
            // are rejected.
            string[] fields = mobAgl.Split(' ');
            if (fields.Length != 3)
            {
            	string msg = "Expected 'height units AGL/MSL' but found fewer fields in [RX Facility].'Antenna Height' value:'"+mobAgl+"'";
                throw new Tap6TaskFileFormatException(msg);
            }
            double z          = TextConverter.Convert(fields[0], -1.0, "Tap6Task.ReadMobileFacility.ReadRxFacilitySection");
            var aglHeight_m   = z * Units.Length.GetToMetersConversion(fields[1]);
            // Unlike the other heights, this one is not rounded to SignificantDigits.
            tmp.Height_m      = aglHeight_m;
            tmp.IsAglReferencedHeight   = string.Equals("agl", fields[2], StringComparison.OrdinalIgnoreCase);
            this.Mob = tmp;

            // now the rx facility's 'levels':
            var lvlSection = new Tap6RxFacilitySection(section);
            if (lvlSection.Levels.Count < 1)
                throw new Tap6TaskFileFormatException("Couldn't find RX Facility 'Levels'");
            // Only the first level feeds the contour field and fraction.
            ContourField_dBu = lvlSection.Levels[0].Field_dBu;
            ContourFraction = lvlSection.Levels[0].FieldFraction;
        }



        private void readLandUse(IniFile ini)
        {
            IDictionary<string, string> landUse = ini.Section("Land Use");
            var s = landUse["Include LUC"];
            // Any non-zero integer enables land use; text that fails to convert gives 0 and leaves
            // it disabled.
            UseLandUse = TextConverter.Convert(s, 0, "Tap6Task.ReadLandUse") != 0;
            LandUseLossTemplate = landUse["LUC Template"];
        }



        private void readObstructions( IniFile ini )
        {
            IDictionary<string, string> obstr = ini.Section("Obstruction Files");
            var s = obstr["Use Files"];
            UseObstructions = TextConverter.Convert(s, 0, "Tap6Task.ReadObstructions") != 0;
            ObstructionFileList = new List<string>();

            if (!UseObstructions)            
                return;
            
            // The maintenance level is raised even when none of the listed files exist and
            // obstructions end up disabled below.
            SetRequiredFeatureMaintenance(new DateTime(2015, 8, 31), "Surface Features");

            var l = new List<string>();
            foreach (var kvp in obstr)
            {
                // Every key starting with "File", in any case, is treated as a file path; keys are
                // taken in the dictionary's own order.
                if (!kvp.Key.StartsWith("File", StringComparison.OrdinalIgnoreCase))
                    continue;
                if (File.Exists(kvp.Value))
                {
                    l.Add(kvp.Value);
                }
                else
                {
                    Log.Error("Obstruction file '{0}' was not found", kvp.Value);
                }
            }
            ObstructionFileList = l;

            if (l.Count < 1)
            {
                Log.Error("Obstructions are enabled, but are not being used because no files are found");
                // Disabled so callers never see obstructions enabled with an empty file list.
                UseObstructions = false;
            }
        }



        /// <summary>
        /// Keeps the latest date only; ties and earlier dates are ignored, so the first feature to
        /// reach a given date keeps the name.
        /// </summary>
        private void SetRequiredFeatureMaintenance(DateTime dt, string feature)
        {
            if (dt <= LatestRequiredMaintenanceDate)
                return;

            LatestRequiredMaintenanceDate = dt;
            LatestMaintenanceFeature = feature;
        }



        /// <summary>
        /// Computes the LrVariabilityMode, which is the mode modifies the LR variability
        /// parameters.  We encode this in the low-order bit, so if we are dealing with
        /// lrmdvar values of 0, 10, 20, 30, ..., then this routine will work fine.
        /// </summary>
        /// <param name="lrmdvar">0, 10, 20, 30, etc.</param>
        /// <returns>LrVariabilityMode</returns>
        public static LrVariabilityMode GetVariabilityMode(int lrmdvar)
        {
            // Only the last decimal digit selects the mode: 23 gives mode 3, and the tens digit is
            // read separately by GetVariabilityModeOptions. Enum.ToObject does not reject digits
            // with no named member.
            int k = lrmdvar % 10;
            var ret = (LrVariabilityMode) Enum.ToObject(typeof (LrVariabilityMode), k);
            return ret;
        }
        


        /// <summary>
        /// Computes the LrVariabilityModeOption, using the high-order encoded bit.
        /// </summary>
        /// <param name="lrmdvar">0,10,20,30, etc.</param>
        /// <returns>LrVariabilityModeOptions</returns>
        public static LrVariabilityModeOptions GetVariabilityModeOptions(int lrmdvar)
        {
            var ret = LrVariabilityModeOptions.None;
            // Thresholds are checked from the highest down, so any value of 30 or more, including
            // 45 or 99, maps to LehpOnly; values below 10, including negatives, give None.
            if (lrmdvar >= 30)
                ret = LrVariabilityModeOptions.LehpOnly;
            else if (lrmdvar >= 20)
                ret = LrVariabilityModeOptions.PaceOnly;
            else if (lrmdvar >= 10)
                ret = LrVariabilityModeOptions.TmmProcedure;
            return ret;
        }
        public static readonly int SignificantDigits = 4;
        #endregion private methods




        /// <summary>
        /// Construct the task filename using the task ID from a data package
        /// </summary>
        /// <exception cref="ArgumentOutOfRangeException"> if taskId parameter is <= 0 </exception>
        /// <param name="taskId"> A value greater than 0 </param>
        /// <returns>task ini file based on task Id</returns>
        public static string TaskIniFilenameFromTaskId(int taskId)
        {
            Validate.IsGreater<int, ArgumentOutOfRangeException>(taskId, 0, "Tap6Task.TaskIniFilenameFromTaskId");
            // Pads to seven digits: task 1234 gives "T0001234.ini"; ids of eight or more digits
            // are written in full, so the name grows longer.
            return string.Format("T{0:0000000}.ini", taskId);
        }


        /// <summary>
        /// Parses a task ID out of an ini filename, IE. t0001234.ini -> 1234
        /// </summary>
        /// <exception cref="ArgumentException"> if parse fails, such as on malformatted filename. </exception>
        /// <param name="iniFilename"> filename of the task, containing task ID between t and the '.' </param>
        /// <returns> task ID of the task </returns>
        public static int TaskIdFromTaskIniFilename(string iniFilename)
        {
            var file = Path.GetFileName(iniFilename);
            if (string.IsNullOrEmpty(file))
            {
                throw new ArgumentException("Unable to get filename from argument");
            }
            var t = file[0];
            if (t != 'T' && t != 't')
            {
                throw new ArgumentException("Task ini filename must begin with T or t");
            }

            // The first dot, not the extension's dot, bounds the id, so the extension check below
            // alone does not guarantee the id text is only digits.
            var dotLoc = file.IndexOf('.');

            var ext = Path.GetExtension(file);
            if (dotLoc < 0 || ext == null || !string.Equals(ext, ".ini", StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Task ini filename must contain the ini file extention");
            }

            // Takes the characters between the leading 'T' and the first dot, e.g. "T0001234.ini"
            // gives "0001234", which parses to 1234; a name with an earlier dot, such as
            // "T12.bak.ini", yields "12" and still parses.
            var work = file.Substring( 1, dotLoc - 1 );


            int tmp;
            if (!Int32.TryParse(work, out tmp))
            {
                throw new ArgumentException("Error parsing task id from task ini filename");             
            }
            return tmp;
        }
    }
}
