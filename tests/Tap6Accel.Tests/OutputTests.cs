/*
 * Runs a contour task through the shared install and writes its results the way OnStudyComplete
 * does. It then reads the results DBF back and checks it. The study points go in through one
 * writer opened with true. The contour points go in through a second writer opened with false, and
 * it adds to the same file: all 11 rows come back from one R<id>.DBF.
 */
using System.IO;
using System.Linq;
using DotNetDBF;
using MitaTia.Tap7.Study.Contour;
using MitaTia.Tap7.Tap6Compatibility;
using Xunit;

namespace Tap6Accel.Tests
{
    /// <summary>
    /// Job 6: the outputs OnStudyComplete writes, outside WPF: the results database R&lt;id&gt;.DBF in the WORK folder the
    /// registry names, one row per study point (CreateTap6ResultsDatabase) and one per contour point (SaveContourResults).
    /// </summary>
    [Collection("Tap6")]
    public class OutputTests
    {
        private readonly Tap6Install _fx;
        public OutputTests(Tap6Install fx) { _fx = fx; }

        [Fact]
        public void ContourTask_WritesItsPointsAndContourToTheResultsDbf()
        {
            // Task 210 replaces the default [Mobile Data] section with an 80 dBu receive field and
            // adds a [Quick Coverage] section at 50 percent; WriteTask supplies every other
            // section.
            _fx.WriteTask(210, "Contour", "[Mobile Data]\nTX_A1AGL=2\nTX_A1AGLUN=m\nMOB_RXREF=AGL\nRX_A1FLD=80\nRX_A1FLDUN=dBu", "[Quick Coverage]\npercent=50");
            var rep = new Reporter();
            var batch = new TaskBatch(_fx.CmdLine("-TaskId", "210"), rep);
            // The E file has two 2 km radials, each starting at 0.10 km with 0.5 km steps, so each
            // radial should give points at 0.5, 1.0, 1.5 and 2.0 km: the eight study points the
            // test counts.
            var results = JobTests.Radial(_fx, batch, rep).RadialStudyResult.Results;
            var task = batch.Model.Task;
            var work = Tap6Environment.GetWorkFolder();
            // The WORK folder comes from the App Paths key the fixture set, so this confirms the
            // registry lookup reached the temporary install.
            Assert.Equal(_fx.Work, work);

            // Distances are converted from metres to km. When a result is a loss, the field column
            // gets Field_dBu instead of the raw value.
            using (var rdw = new Tap6ResultsDbfWriter(task, work, true))
                foreach (var pr in results.SelectMany(p => p.Results))
                    rdw.WriteResult(pr.LandUseLoss_dB ?? 0, 0, pr.Point.Point.Elevation_m, pr.Point.Point.Latitude_deg, pr.Point.Point.Longitude_deg,
                        pr.Point.Azimuth_deg, pr.Point.Distance_m * 0.001, pr.Result.IsValueLoss_dB ? pr.Field_dBu : pr.Result.Value,
                        pr.Result.IsError ? 1 : 0, pr.Result.ErrorNum);
            // Formats the model short name, then the contour fraction as a percentage to one
            // decimal, then the contour field to three decimals.
            var description = string.Format("{0} CTR {1:0.0}% {2:0.000}dBu", task.PropagationModel.ShortName, task.ContourFraction * 100.0, task.ContourField_dBu);
            using (var rdw = new Tap6ResultsDbfWriter(task, work, false))
                foreach (var c in results.Select(p => (ContourStudyResult)p.PostProcessorResults))
                    rdw.WriteResult(0.0, 0, 0, description, c.Point.Point.Latitude_deg, c.Point.Point.Longitude_deg,
                        c.Point.Azimuth_deg, c.Point.Distance_m * 0.001, c.Field_dBu, 0, 0);

            var rows = new System.Collections.Generic.List<object[]>();
            // The file name is R plus the task id padded to seven digits, here R0000210.DBF.
            using (var s = File.OpenRead(Path.Combine(work, "R0000210.DBF")))
            using (var r = new DBFReader(s))
                for (object[] rec; (rec = r.NextRecord()) != null;) rows.Add(rec);
            // Column 3 holds the description, trimmed because DBF character fields are
            // space-padded.
            var desc = rows.Select(r => ((string)r[3]).Trim()).ToList();
            // The transmitter site, the eight study points, then the two contour points.
            Assert.Equal(11, rows.Count);
            // Study-point rows are labelled with the model short name followed by " RAD".
            Assert.Equal(8, desc.Count(d => d == task.PropagationModel.ShortName + " RAD"));
            // Skip(9) passes over the site row and the eight study rows, leaving only the contour
            // rows.
            Assert.Equal(new[] { description, description }, desc.Skip(9));
            // Row 8 is the last study point; the test expects 2.0 in column 7, the 2 km end of the
            // last radial.
            Assert.Equal(2.0, System.Convert.ToDouble(rows[8][7]), 3);
        }
    }
}
