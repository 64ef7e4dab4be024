/*
 * Checks that Tap6Task reads the task INI with its E- and A-files, with units converted to metres,
 * radians and dBm. It covers facility, mobile, model, land use, interpolator, radials, tile bounds
 * and antenna patterns. Each test writes a task under its own id through the fixture's WriteTask,
 * overriding only the sections it tests, and parses it with Read. ReadWithCommaDecimals repeats
 * the read under a German culture. Malformed task content or a missing E- or A-file must raise
 * Tap6TaskFileFormatException, while a missing task file raises a bare FileNotFoundException.
 */
using System;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.PropagationModel.Egli;
using MitaTia.Tap7.Study;
using Xunit;

namespace MitaTia.Tap7.Tap6Compatibility.Tests
{
    /// <summary>Jobs 1-3: the task INI with its E-file and A-file, as Tap6Task reads them.</summary>
    [Collection("Tap6")]
    public class TaskTests
    {
        private readonly Tap6Install _fx;
        public TaskTests(Tap6Install fx) { _fx = fx; }

        private Tap6Task Read(string path) => new Tap6Task(path, _fx.Geo.SpatialReferenceFactory);

        /// <summary>Reads the task on a machine whose decimal separator is a comma.</summary>
        private Tap6Task ReadWithCommaDecimals(string path)
        {
            // The culture is restored in finally, so a failed read cannot leave de-DE in place for
            // later tests.
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            try { return Read(path); }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
        }

        [Fact]
        public void RadialTask_ReadsFacilityMobileModelLandUseAndInterpolator()
        {
            var t = Read(_fx.WriteTask(101, "Threshold (Radial)"));

            Assert.Equal(101, t.TaskId);
            Assert.Equal(Tap6TaskType.RadialThreshold, t.TaskType);
            Assert.Equal("Study 101", t.Description);
            Assert.Equal("Summary 101", t.Summary);
            Assert.Equal(34.5, t.Fac.Location.Latitude_deg, 3);
            Assert.Equal(-85.5, t.Fac.Location.Longitude_deg, 3);
            // fac_elv=100 ft → 30.48 m; adding the 30 m antenna height gives 60.48 m MSL.
            Assert.Equal(30.48, t.Fac.Location.Elevation_m, 6);
            Assert.Equal(30.0, t.Fac.AntennaInstallation.HeightAgl_m, 6);
            Assert.Equal(60.48, t.Fac.AntennaInstallation.HeightMsl_m, 6);
            // tx_a1orien=90 degrees is π/2 radians.
            Assert.Equal(Math.PI / 2, t.Fac.AntennaInstallation.Orientation_rad, 9);
            // 100 W ERP is 10·log10(100 000 mW) = 50 dBm.
            Assert.Equal(50.0, t.Fac.Transmitter.TxErp_dBm, 6);
            Assert.Equal(450.0, t.Fac.Transmitter.TxFrequency_MHz);
            Assert.Equal("Hill", t.Fac.Description);
            Assert.True(t.CalcElevationMode);
            // The mobile TX_A1AGL of 6 ft is 1.8288 m.
            Assert.Equal(1.8288, t.Mob.Height_m, 4);
            Assert.True(t.Mob.IsAglReferencedHeight);
            Assert.Equal(39.0, t.ContourField_dBu);
            // A threshold task read from Mobile Data carries no contour percent, which shows up as
            // a negative fraction.
            Assert.True(t.ContourFraction < 0);
            Assert.IsType<EgPropagationModel>(t.PropagationModel);
            Assert.Equal(1.333, t.PropagationModelParameters.EffectiveCurvature);
            Assert.True(t.IsSupported);
            Assert.True(t.UseLandUse);
            Assert.Equal("URBAN", t.LandUseLossTemplate);
            Assert.False(t.UseObstructions);
            Assert.IsType<ElevationFccInterpolator>(t.Interpolator);
            Assert.IsType<AllStudyPointFilter>(t.StudyPointFilter);
            Assert.Null(t.GetTileDefinition());

            t.SetFacElevation(200.0);
            // Changing the ground elevation moves the MSL height with it: 200 + 30 = 230 m.
            Assert.Equal(230.0, t.Fac.AntennaInstallation.HeightMsl_m, 6);
        }

        [Theory]
        [InlineData("model=Longley-Rice\nLR_DESC=d\nLR_NOTES=n\nPOLARIZ=horizontal\nSUR_REFRAC=301\nSEA_REFRAC=0\nEFF_CURV=1.5\nREL_PERMIT=15\nCONDUCTIVI=0.005\nCLIM_CODE=5\nLR_MDVAR=12\nLR_VARLOC=50\nLR_VARTIM=0.9\nLR_VARSIT=50",
            "LrPropagationModel", "VariabilityModeOptions", "TmmProcedure")]
        [InlineData("model=Bullington\nmin_dist=2\nmindistun=km\nloss_mode=Min Distance", "BuMinDistancePropagationModel", "MinimumDistance_m", "2000")]
        [InlineData("model=Bullington\nmin_dist=30\nmindistun=m\nloss_mode=Obstacle Peaks", "BuObstaclePeaksPropagationModel", "MinimumHeight_m", "30")]
        [InlineData("model=Bullington\nmin_dist=0\nmindistun=m\nloss_mode=-1", "BuInflectionPropagationModel", "EffectiveCurvature", "1.333")]
        [InlineData("model=Okumura\narea_cor=Suburban\norient_cor=Along Path\nslope_cor=No correction\nridges_cor=yes\nhilloc_cor=No correction\nlndsea_cor=No correction\nrolhil_cor=No correction\nlocs_cor=yes\nhil_dist=1\nhil_distun=Mi\nlocs_prcnt=90\nlndse_el=10\nlndse_elun=ft",
            "OkPropagationModel", "LocationFraction", "0.9")]
        [InlineData("model=Shadow", "ShPropagationModel", "EffectiveCurvature", "1.333")]
        [InlineData("model=Shadow - Fixed Angle", "SfPropagationModel", "EffectiveCurvature", "1.333")]
        [InlineData("model=Hata/Davidson\narea_cor=Quasi-Open", "HdPropagationModel", "CorrectionOption", "QuasiOpen")]
        [InlineData("model=Rounded Obstacle\nRO_AMODE=Diffraction\nRO_OBRES=100\nRO_OBRESUN=ft", "RoPropagationModel", "ObstacleResolution_m", "30.48")]
        public void PropagationModel_EachModelTakesItsOwnKeys(string section, string model, string property, string expected)
        {
            // The given Propagation Model section replaces the default Egli one.
            var t = Read(_fx.WriteTask(102, "Threshold (Radial)", "[Propagation Model]\n" + section));

            Assert.Equal(model, t.PropagationModel.GetType().Name);
            Assert.True(t.IsSupported);
            var value = t.PropagationModelParameters.GetType().GetProperty(property).GetValue(t.PropagationModelParameters);
            // Doubles are rounded to six places and formatted in the invariant culture, so 100 ft
            // matches "30.48" and 2 km matches "2000".
            Assert.Equal(expected, Convert.ToString(value is double d ? Math.Round(d, 6) : value, System.Globalization.CultureInfo.InvariantCulture));
        }

        [Fact]
        public void LongleyRice_ReadsItsOwnCurvatureAndPercentsAsFractions()
        {
            // Unlike the theory case, this uses LR_MDVAR=31, vertical polarisation and
            // LR_VARSIT=1.
            var t = Read(_fx.WriteTask(103, "Threshold (Radial)", "[Propagation Model]\nmodel=Longley-Rice\nLR_DESC=d\nLR_NOTES=n\nPOLARIZ=Vertical\n"
                + "SUR_REFRAC=301\nSEA_REFRAC=0\nEFF_CURV=1.5\nREL_PERMIT=15\nCONDUCTIVI=0.005\nCLIM_CODE=5\nLR_MDVAR=31\nLR_VARLOC=50\nLR_VARTIM=0.9\nLR_VARSIT=1"));
            dynamic p = t.PropagationModelParameters;

            Assert.Equal(1.5, (double)p.EffectiveCurvature);
            Assert.False((bool)p.HorizontalPolarization);
            // LR_VARLOC=50 is expected as 0.5, while LR_VARTIM=0.9 and LR_VARSIT=1 are expected
            // unchanged as 0.9 and 1.0.
            Assert.Equal(0.5, (double)p.LocationVariability);
            Assert.Equal(0.9, (double)p.TimeVariability);
            Assert.Equal(1.0, (double)p.SituationVariability);
            Assert.Equal("LehpOnly", p.VariabilityModeOptions.ToString());
            Assert.Equal(1, (int)Tap6Task.GetVariabilityMode(31));
        }

        [Fact]
        public void BullingtonFigure12_IsReadButNotSupported()
        {
            var t = Read(_fx.WriteTask(104, "Threshold (Radial)", "[Propagation Model]\nmodel=Bullington\nmin_dist=0\nmindistun=m\nloss_mode=Figure 12"));

            // The Figure 12 loss mode parses without an exception but leaves the task unsupported.
            Assert.False(t.IsPropagationModelDeployable);
            Assert.False(t.IsSupported);
        }

        [Fact]
        public void RadialParameters_ComeFromTheEFileSortedByAzimuth()
        {
            var p = Read(_fx.WriteTask(105, "Threshold (Radial)")).RadialStudyParameters;

            Assert.False(p.IsTargetStudy);
            // Step=0.5 km gives 500 m between study points; the E-file's 0.10 km step gives
            // TopoStep 100.
            Assert.Equal(500.0, p.StudyPointStep_m);
            Assert.Equal(100.0, p.TopoStep);
            // The E-file lists 180° then 360°; 360° comes back as 0° and sorts first, so 1 mile
            // (1609.344 m) comes before 2 km.
            Assert.Equal(new[] { 0.0, 180.0 }, p.Radials.Select(r => r.Azimuth_deg));
            Assert.Equal(new[] { 1609.344, 2000.0 }, p.Radials.Select(r => r.Distance_m));
            // Index 1 is the 180° radial, whose end point the E-file gives as 34.482, -85.5.
            Assert.Equal(34.4820, p.Tap6Radials[1].EndPoint.Latitude_deg);
            Assert.Equal(-85.5, p.Tap6Radials[1].EndPoint.Longitude_deg);
            // The same expectations must hold under de-DE, whose comma decimal separator must not
            // change how dotted numbers are parsed.
            var comma = ReadWithCommaDecimals(_fx.WriteTask(117, "Threshold (Radial)")).RadialStudyParameters;
            Assert.Equal(34.4820, comma.Tap6Radials[1].EndPoint.Latitude_deg);
            Assert.Equal(new[] { 1609.344, 2000.0 }, comma.Radials.Select(r => r.Distance_m));
        }

        [Fact]
        public void TargetAndContourTasks_TakeTheirTypesRxFacilityLevelAndQuickCoverage()
        {
            // Level fields start with value, unit and percent: level 1 gives 45 dBu at 90%.
            const string rx = "[RX Facility]\nAntenna Height=10 m AGL\nLevel 1=45|dBu|90|0|S|10|m|AGL|first\nLevel 2=30|dBu|50|0|S|10|m|AGL|second";
            // Upper-case type text together with End Only=1 must still parse, as a target study.
            var target = Read(_fx.WriteTask(106, "THRESHOLD (RADIAL)", "[Field Dis]\nStep=0.5\nStep Units=km\nEnd Only=1"));
            // The bare Mobile Data header drops that section, so the receiver is taken from RX
            // Facility.
            var contour = Read(_fx.WriteTask(107, "Contour", "[Mobile Data]", rx, "[Elevation Data]\nELX_INT=Closest Point"));
            var quick = Read(_fx.WriteTask(108, "Contour", "[Mobile Data]", rx, "[Quick Coverage]\npercent=50"));

            Assert.Equal(Tap6TaskType.TargetThreshold, target.TaskType);
            Assert.True(target.RadialStudyParameters.IsTargetStudy);
            Assert.Equal(Tap6TaskType.Contour, contour.TaskType);
            Assert.Equal(2, contour.RadialStudyParameters.Radials.Count);
            Assert.Equal("Contours", contour.LatestMaintenanceFeature);
            // The mobile height comes from Antenna Height=10 m AGL.
            Assert.Equal(10.0, contour.Mob.Height_m);
            Assert.Equal(45.0, contour.ContourField_dBu);
            // Level 1's 90 percent becomes 0.9.
            Assert.Equal(0.9, contour.ContourFraction, 9);
            Assert.IsType<ElevationClosestPointInterpolator>(contour.Interpolator);
            // With Quick Coverage percent=50 the fraction is 0.5, not level 1's 0.9.
            Assert.Equal(0.5, quick.ContourFraction, 9);
            var comma = ReadWithCommaDecimals(_fx.WriteTask(118, "Contour", "[Mobile Data]", "[RX Facility]\nAntenna Height=10 m AGL\nLevel 1=45.5|dBu|90|0|S|10|m|AGL|first"));
            Assert.Equal(45.5, comma.ContourField_dBu);
        }

        [Fact]
        public void TileTask_GivesTheTileDefinitionInMeters()
        {
            var t = Read(_fx.WriteTask(109, "Threshold (Tile)", "[Elevation Data]\nELX_INT=FCC\nelt_nlat=34.6\nelt_slat=34.4\nelt_wlon=-85.6\n"
                + "elt_elon=-85.4\nelt_nss=100\nelt_nssun=ft\nelt_ews=0.1\nelt_ewsun=km\nelt_els=30\nelt_elsun=m"));
            var tile = t.GetTileDefinition();

            Assert.Equal(Tap6TaskType.TileThreshold, t.TaskType);
            Assert.Null(t.RadialStudyParameters);
            // elt_nlat and elt_wlon form the top-left corner, elt_slat and elt_elon the
            // bottom-right.
            Assert.Equal(34.6, tile.Rectangle.TopLeft.Latitude_deg);
            Assert.Equal(-85.6, tile.Rectangle.TopLeft.Longitude_deg);
            Assert.Equal(34.4, tile.Rectangle.BottomRight.Latitude_deg);
            Assert.Equal(-85.4, tile.Rectangle.BottomRight.Longitude_deg);
            // elt_nss 100 ft → 30.48 m vertical step, elt_ews 0.1 km → 100 m horizontal step,
            // elt_els 30 m → TopoStep 30.
            Assert.Equal(30.48, tile.VerticalStep_m);
            Assert.Equal(100.0, tile.HorizontalStep_m);
            Assert.Equal(30.0, tile.TopoStep);
            Assert.Same(t, tile.Task);

            var bad = Read(_fx.WriteTask(110, "Threshold (Tile)", "[Elevation Data]\nELX_INT=FCC\nelt_nlat=95\nelt_slat=34.4\nelt_wlon=-85.6\n"
                + "elt_elon=-85.4\nelt_nss=100\nelt_nssun=ft\nelt_ews=0.1\nelt_ewsun=km\nelt_els=30\nelt_elsun=m"));
            // A latitude of 95 does not stop the task from being read; only GetTileDefinition
            // raises the format error.
            Assert.Throws<Tap6TaskFileFormatException>(() => bad.GetTileDefinition());
        }

        [Fact]
        public void Antenna_PatternFromTheAFileGivesGainsRelativeToTheMainLobe()
        {
            var path = _fx.WriteTask(111, "Threshold (Radial)");
            // Both pattern peaks are 3 dB and equal tx_a1gain, so each expected relative gain
            // below is the record's gain minus 3.
            File.WriteAllText(Path.Combine(_fx.Work, "A0000111.ini"), "[antenna data]\ntx_a1gain=3\ntx_a1gnun=dBd\n"
                + "hrec1=1|0|3\nhrec2=2|90|-7\nhrec3=3|180|-17\nhrec4=4|270|-7\nvrec1=1|-10|-3\nvrec2=2|0|3\nvrec3=3|10|-13\n");
            var t = Read(path);
            var a = t.Fac.Antenna;
            var inst = t.Fac.AntennaInstallation;

            Assert.Equal(3.0, a.MainLobeGain_dBd);
            // The orientation is 90°, so bearing 90 hits the 0° record: 3 − 3 = 0. Bearing 180
            // hits the 90° record: −7 − 3 = −10. Bearing 270 hits the 180° record: −17 − 3 = −20.
            Assert.Equal(0.0, a.InterpolateAzimuthGain_rel_dBd(90, inst, -99, out var e1), 9);
            Assert.Equal(-10.0, a.InterpolateAzimuthGain_rel_dBd(180, inst, -99, out e1), 9);
            Assert.Equal(-20.0, a.InterpolateAzimuthGain_rel_dBd(270, inst, -99, out e1), 9);
            // At −10° elevation the vertical record is −3, giving −3 − 3 = −6.
            Assert.Equal(-6.0, a.InterpolateElevationGainRelDbd(90, -10, inst, ElevationGainInterpolationMode.Default, -99, out e1), 9);

            // WriteTask writes the default A-file for this task, so the 111 pattern is copied over
            // it and the task is read again below.
            var inverted = Read(_fx.WriteTask(112, "Threshold (Radial)", "[facility data]\nfac_elv=0\nfac_elvun=m\ndeclat=34.5\ndeclon=-85.5\nFAC_DATUM=WGS84\n"
                + "tx_a1agl=30\ntx_a1aglun=m\ntx_a1elmod=MSL\ntx_a1orien=0\ntx_a1etilt=0\ntx_a1mtilt=0\ntx_a1mdir=0\ntx_a1invrt=1\ntx_a1erp=50\ntx_a1erpun=dBm\n"
                + "tx_freqmhz=450\ntx_a1gain=3\ntx_a1gnun=dBd\nFAC_DESC=Hill\nfac_elmode=file"));
            File.WriteAllText(Path.Combine(_fx.Work, "A0000112.ini"), File.ReadAllText(Path.Combine(_fx.Work, "A0000111.ini")));
            inverted = Read(Path.Combine(_fx.Work, "T0000112.ini"));
            // With tx_a1invrt=1 the −10° lookup lands on the 10° record: −13 − 3 = −16.
            Assert.Equal(-16.0, inverted.Fac.Antenna.InterpolateElevationGainRelDbd(0, -10, inverted.Fac.AntennaInstallation, ElevationGainInterpolationMode.Default, -99, out e1), 9);
            // fac_elmode=file leaves CalcElevationMode false.
            Assert.False(inverted.CalcElevationMode);

            // An A-file with a gain but no hrec or vrec records gives a unity azimuth pattern.
            File.WriteAllText(Path.Combine(_fx.Work, "A0000112.ini"), "[antenna data]\ntx_a1gain=0\ntx_a1gnun=dBd\n");
            var omni = Read(Path.Combine(_fx.Work, "T0000112.ini")).Fac.Antenna;
            Assert.True(omni.AzimuthUnityGain);
            Assert.Equal(0.0, omni.InterpolateAzimuthGain_rel_dBd(123, inst, -99, out e1));
        }

        [Theory]
        [InlineData("[TASK]\ntask id=0\ntask type=Contour")]
        [InlineData("[TASK]\ntask id=113\ntask type=Elevation List")]
        [InlineData("[Propagation Model]\nmodel=Free Space")]
        [InlineData("[Propagation Model]\nmodel=Hata/Davidson\narea_cor=Downtown")]
        [InlineData("[Propagation Model]\nmodel=Bullington\nloss_mode=Min Distance")]
        [InlineData("[Mobile Data]\nTX_A1AGL=6\nTX_A1AGLUN=ft\nMOB_RXREF=AGL\nRX_A1FLD=39\nRX_A1FLDUN=dBm")]
        [InlineData("[Mobile Data]", "[RX Facility]\nAntenna Height=10 m\nLevel 1=45|dBu|90|0|S|10|m|AGL|first")]
        [InlineData("[Mobile Data]", "[RX Facility]\nAntenna Height=10 m AGL\nLevel 1=45|dBu|90")]
        [InlineData("[facility data]\nfac_elv=0")]
        [InlineData("[facility data]\nfac_elv=0\nfac_elvun=m\ndeclat=95\ndeclon=-85.5\nFAC_DATUM=WGS84")]
        public void MalformedTask_RaisesTaskFileFormatException(params string[] sections)
        {
            // Each case changes one part of an otherwise valid task. The cases are a zero id, an
            // unsupported type or model, an unknown area correction, Bullington without min_dist
            // and its unit, and a field in dBm. The rest are a height without AGL, a level with
            // only three fields, a facility section missing its keys, and a latitude of 95.
            var path = _fx.WriteTask(113, "Threshold (Radial)", sections);
            Assert.Throws<Tap6TaskFileFormatException>(() => Read(path));
        }

        [Fact]
        public void MissingEOrAFile_RaisesTaskFileFormatException()
        {
            var path = _fx.WriteTask(114, "Threshold (Radial)");
            // With only the A-file gone, the wrapped cause is an ArgumentException.
            File.Delete(Path.Combine(_fx.Work, "A0000114.ini"));
            Assert.IsType<ArgumentException>(Assert.Throws<Tap6TaskFileFormatException>(() => Read(path)).InnerException);
            File.Delete(Path.Combine(_fx.Work, "E0000114.ini"));
            // Once the E-file is also gone, the wrapped cause becomes a FileNotFoundException.
            Assert.IsType<FileNotFoundException>(Assert.Throws<Tap6TaskFileFormatException>(() => Read(path)).InnerException);
            // A missing task file is not wrapped at all.
            Assert.Throws<FileNotFoundException>(() => Read(Path.Combine(_fx.Work, "T0000999.ini")));
        }

        [Fact]
        public void Obstructions_KeepOnlyFilesThatExist()
        {
            var sf = Path.Combine(_fx.Folder, "SURFACE", "trees.dbf");
            File.WriteAllText(sf, "");
            // File2 names a file that does not exist, so it is left out of the list.
            var some = Read(_fx.WriteTask(115, "Threshold (Radial)", "[Obstruction Files]\nUse Files=1\nFile1=" + sf + "\nFile2=" + sf + ".gone"));
            var none = Read(_fx.WriteTask(116, "Threshold (Radial)", "[Obstruction Files]\nUse Files=1\nFile1=" + sf + ".gone"));

            Assert.True(some.UseObstructions);
            Assert.Equal(new[] { sf }, some.ObstructionFileList);
            Assert.Equal("Surface Features", some.LatestMaintenanceFeature);
            // When none of the listed files exist, Use Files=1 still yields no obstructions.
            Assert.False(none.UseObstructions);
            Assert.Empty(none.ObstructionFileList);
        }

        [Fact]
        public void TaskIniFilename_AndTaskIdFromIt()
        {
            // Ids are zero-padded to seven digits after a T prefix.
            Assert.Equal("T0001234.ini", Tap6Task.TaskIniFilenameFromTaskId(1234));
            // Prefix and extension are matched case-insensitively, and any folder part is ignored.
            Assert.Equal(1234, Tap6Task.TaskIdFromTaskIniFilename(Path.Combine("WORK", "t0001234.INI")));
            Assert.Throws<ArgumentOutOfRangeException>(() => Tap6Task.TaskIniFilenameFromTaskId(0));
            // Names with another prefix, another extension or a non-numeric id are all rejected.
            Assert.Throws<ArgumentException>(() => Tap6Task.TaskIdFromTaskIniFilename("E0001234.ini"));
            Assert.Throws<ArgumentException>(() => Tap6Task.TaskIdFromTaskIniFilename("T0001234.txt"));
            Assert.Throws<ArgumentException>(() => Tap6Task.TaskIdFromTaskIniFilename("Tabc.ini"));
        }
    }
}
