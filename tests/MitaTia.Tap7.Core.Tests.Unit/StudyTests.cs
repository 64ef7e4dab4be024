/*
 * Drives the path, radial and tile study engines over flat 200 m terrain with a propagation model
 * whose loss equals terrain plus obstruction height, so each expected field is a free-space field
 * minus a known height. Terrain and FreeSpace_dBu build the raster and the expected free-space
 * value, and Jobs assembles each job. Each test then varies one part, such as no-data cells, land
 * use, receiver height, pre-processor or post-processor. A ProgressLog captures progress and lets
 * one test stop a radial run early.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Contour;
using MitaTia.Tap7.Study.Radial;
using MitaTia.Tap7.Study.SurfaceFeatures;
using MitaTia.Tap7.Study.Tile;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class StudyTests
    {
        // 200 m of terrain around the site at (-100, 40), which stands at 100 m
        private static IElevationMultiSource Terrain(float[,] cells = null)
        {
            // The grid starts at west -100.5, north 40.5 with 0.25-degree cells, so a 4 by 4 grid
            // spans to -99.5, 39.5, and the site at (-100, 40) lands at fractional pixel (2, 2),
            // the middle of the grid.
            return Jobs.Elevation(new GridElevationSource(-100.5, 40.5, 0.25, cells ?? Fill(4, 4, 200f)));
        }

        private static float[,] Fill(int rows, int cols, float value)
        {
            var cells = new float[rows, cols];
            for (int y = 0; y < rows; y++) for (int x = 0; x < cols; x++) cells[y, x] = value;
            return cells;
        }

        // over the slant path from the antenna at 130 m to the receiver 10 m above the 200 m terrain
        private static double FreeSpace_dBu(double distance_m)
        {
            // The 80 m term is the gap between the 210 m receiver and the 130 m antenna, combined
            // with the ground distance into a slant range; at 600 m the slant range is sqrt(360000
            // + 6400), about 605.3 m.
            return 106.92 + 30.0 - 20.0 * Math.Log10(Math.Sqrt(distance_m * distance_m + 80.0 * 80.0));
        }

        [Fact]
        public void PathStudyEngine_StudiesTheNearestSamplesWithLookedUpTerrain()
        {
            var job = Jobs.Job(Terrain());
            var site = job.TransmitFacility.Location;
            // A 1000 m eastward path sampled every 100 m holds 11 points, 0 to 1000 m, which is
            // why progress below runs from 0 to 11.
            var path = new Wgs84ConstantAzimuthPath(site, 90.0, 1000.0, 100.0);
            var progress = new ProgressLog();

            var result = PathStudyEngine.Execute(job, path, 250.0, progress);

            // Study points are requested every 250 m but samples exist only every 100 m; the test
            // expects the 250 and 750 m requests to land on the 300 and 800 m samples.
            Assert.Equal(new[] { 300.0, 500.0, 800.0, 1000.0 }, result.Results.Select(r => r.Point.Distance_m));
            Assert.Equal(100.0, path.ElevationList[0]);                     // the site keeps its own elevation
            Assert.All(path.ElevationList.Skip(1), e => Assert.Equal(200.0, e));
            foreach (var r in result.Results)
            {
                Assert.Equal(FreeSpace_dBu(r.Point.Distance_m), r.Freespace.FreespaceField_dBu, 9);
                // TerrainLossModel returns the height at the study point, so 200 here shows the
                // path was filled from the raster instead of carrying the site's 100 m elevation.
                Assert.Equal(200.0, r.Result.Value);                         // the model saw the looked-up terrain
                Assert.Equal(r.Freespace.FreespaceField_dBu - 200.0, r.Field_dBu, 9);
                Assert.Null(r.LandUseLoss_dB);
            }
            Assert.Equal(Tuple.Create(0, 11), progress.Reports.First());
            Assert.Equal(Tuple.Create(11, 11), progress.Reports.Last());
            Assert.NotEmpty(result.Timers);
            Assert.Equal(1000.0, result.Path.Distance_m, 6);
            Assert.StartsWith("Distance (m), Latitude (deg), Longitude (deg), Elevation (m), Az Ant Gain (dBd)", result.Results[0].GetCsvHeader());
            Assert.Equal(result.Results[0].GetCsvHeader().Split(',').Length, result.Results[0].GetCsv().Split(',').Length);
        }

        [Fact]
        public void PathStudyEngine_AppliesNoDataPolicyLandUseLossAndTheBelowTerrainMarker()
        {
            // the east half of the terrain holds no data: the job's policy puts 0 m there
            var cells = Fill(4, 4, 200f);
            // Columns 2 and 3 lie east of the site's pixel x of 2, so every point on the eastward
            // path reads a -9999 cell.
            for (int y = 0; y < 4; y++) { cells[y, 2] = -9999f; cells[y, 3] = -9999f; }
            var box = new GeoBoundingBox(new Wgs84Point(-100.5, 40.5));
            box.Add(new Wgs84Point(-99.5, 39.5));
            // The land-use box covers the whole terrain grid with code 41, and the table maps that
            // code to 6 dB, so each study point should carry 6 dB of land-use loss.
            var lulc = new LulcParameters(true, true, new BoxLulcSource(box, 41), new LulcLossTable(new Dictionary<byte, double> { { 41, 6.0 } }));
            var job = Jobs.Job(Terrain(cells), lulc: lulc);
            var path = new Wgs84ConstantAzimuthPath(job.TransmitFacility.Location, 90.0, 1000.0, 100.0);

            var result = PathStudyEngine.Execute(job, path, 500.0, new ProgressLog());

            Assert.All(path.ElevationList.Skip(1), e => Assert.Equal(0.0, e));
            Assert.All(result.Results, r => Assert.Equal(6.0, r.LandUseLoss_dB));
            // The no-data policy makes the terrain 0 m, so the model's loss is 0 and the field is
            // free space minus only the 6 dB land-use loss.
            Assert.Equal(result.Results[0].Freespace.FreespaceField_dBu - 0.0 - 6.0, result.Results[0].Field_dBu, 9);

            // a receiver given above sea level but under the terrain is not evaluated
            var plain = Jobs.Job(Terrain());
            // The copied job changes only the receiver: 150 m with IsAglReferencedHeight left
            // unset, which this test treats as a height above sea level, below the 200 m ground.
            var low = new StudyJobParameters(plain.TopographicParameters, plain.LulcParameters, plain.PropagationModel, plain.PropagationModelParameters,
                plain.TransmitFacility, new MobileFacility { Height_m = 150.0 }, plain.StudyPointFilter, plain.PathPreProcessor, plain.PathPostProcessor);
            var marked = PathStudyEngine.Execute(low, new Wgs84ConstantAzimuthPath(plain.TransmitFacility.Location, 90.0, 1000.0, 100.0), 500.0, new ProgressLog());
            Assert.All(marked.Results, r => Assert.True(r.Result.IsError && r.Result.Value == -8888.0));
        }

        [Fact]
        public void StudyJobParameters_ValidateJobRejectsMissingPartsAndSteps()
        {
            var job = Jobs.Job(Terrain());
            StudyJobParameters.ValidateJob(job);
            // A null transmit facility must be rejected by ValidateJob itself, while a zero
            // topographic step and a zero study spacing are caught by Execute with different
            // exception types.
            Assert.Throws<ArgumentNullException>(() => StudyJobParameters.ValidateJob(new StudyJobParameters(job.TopographicParameters, job.LulcParameters,
                job.PropagationModel, job.PropagationModelParameters, null, job.MobileFacility, job.StudyPointFilter, job.PathPreProcessor, job.PathPostProcessor)));
            Assert.Throws<StudyJobException>(() => PathStudyEngine.Execute(Jobs.Job(Terrain(), step_m: 0.0),
                new Wgs84ConstantAzimuthPath(job.TransmitFacility.Location, 90.0, 1000.0, 100.0), 100.0, new ProgressLog()));
            Assert.Throws<ArgumentOutOfRangeException>(() => PathStudyEngine.Execute(job,
                new Wgs84ConstantAzimuthPath(job.TransmitFacility.Location, 90.0, 1000.0, 100.0), 0.0, new ProgressLog()));
        }

        [Fact]
        public void RadialStudyEngine_StudiesEachAzimuthOnceWithTheLongestRadialAndContours()
        {
            // The contour field is the expected field at 550 m, between the 500 and 800 m study
            // points; with fields falling along the path and fraction 1.0, the last qualifying
            // point is 500 m.
            var contour = new ContourStudyPathPostProcessor(FreeSpace_dBu(550.0) - 200.0, 1.0);
            var job = Jobs.Job(Terrain(), post: contour);
            // Three radials share azimuth 90, and the test expects that azimuth studied once with
            // its 1000 m radial, giving two results for four radials.
            var radials = new List<IPolarVector> { new PolarVector(0.0, 1000.0), new PolarVector(90.0, 500.0), new PolarVector(90.0, 1000.0), new PolarVector(90.0, 700.0) };
            var progress = new ProgressLog();

            var result = RadialStudyEngine.Execute(new RadialStudyJobParameters(radials, 250.0), job, progress);

            Assert.Equal(new[] { 0.0, 90.0 }, result.Results.Select(r => r.Path.Azimuth_deg).OrderBy(a => a).Select(a => Math.Round(a, 6)));
            Assert.All(result.Results, r => Assert.Equal(1000.0, r.Path.Distance_m, 6));
            // fields fall with distance: the last point reaching the contour field is the one at 500 m
            Assert.All(result.Results, r => Assert.Equal(500.0, ((ContourStudyResult)r.PostProcessorResults).Point.Distance_m));
            // Progress still counts all four supplied radials although only two paths are studied.
            Assert.Equal(Tuple.Create(4, 4), progress.Reports.Last());
            Assert.Equal(0.0, new PolarVector().Distance_m);

            // ProgressLog returns false on its second report, because a count of 2 is not below 2,
            // so the engine stops after one studied radial.
            var stopped = new ProgressLog { StopAfter = 2 };
            Assert.Single(RadialStudyEngine.Execute(new RadialStudyJobParameters(radials, 250.0), job, stopped).Results);
            Assert.Throws<RadialStudyJobParameterException>(() => new RadialStudyJobParameters(radials, 0.0));
        }

        [Fact]
        public void ContourPostProcessor_KeepsTheLastPointMeetingTheFractionOrFallsBackTo1m()
        {
            var job = Jobs.Job(Terrain());
            var path = new Wgs84ConstantAzimuthPath(job.TransmitFacility.Location, 45.0, 1000.0, 100.0);
            // A 200 m spacing on the 100 m path gives study points at 200, 400, 600, 800 and 1000
            // m, which are fields[0] to fields[4].
            var result = PathStudyEngine.Execute(job, path, 200.0, new ProgressLog());      // points at 200..1000
            var fields = result.Results.Select(r => r.Field_dBu).ToArray();

            // With the threshold at the 800 m field, points from 200 to 800 m reach it and 1000 m
            // does not; 4 of 5 is exactly 0.8, so the 1000 m point is kept.
            var half = (ContourStudyResult)new ContourStudyPathPostProcessor(fields[3], 0.8).Evaluate(result);
            Assert.Equal(1000.0, half.Point.Distance_m);                     // 4 of 5 points reach the field
            // One dB above the strongest field means no point qualifies, so the result falls back
            // to a point 1 m out on the path's 45-degree azimuth.
            var none = (ContourStudyResult)new ContourStudyPathPostProcessor(fields[0] + 1.0, 0.5).Evaluate(result);
            Assert.Equal(1.0, none.Point.Distance_m);
            Assert.Equal(45.0, none.Point.Azimuth_deg, 6);
            Assert.Throws<ArgumentException>(() => new ContourStudyPathPostProcessor(50.0, 0.0));
        }

        [Fact]
        public void TileStudyEngine_StudiesEveryGridPointInRowOrder()
        {
            var site = Jobs.Site();
            var calc = new Tap7GeoCalc();
            var rect = new GeoBoundingBox(site.Location);                    // the site is the south-west grid point
            // The north-east corner is 2500 m east and 1500 m north of the site, converted to
            // degrees at latitude 40; 1000 m steps then give columns at 0, 1000 and 2000 m and
            // rows at 0 and 1000 m, so 2 rows by 3 columns.
            rect.Add(new Wgs84Point(-100.0 + 2500.0 / calc.CalcMetersPerDegLongitude(40.0), 40.0 + 1500.0 / calc.CalcMetersPerDegLatitude(40.0)));
            var job = Jobs.Job(Terrain(), site);
            var progress = new ProgressLog();

            var result = TileStudyEngine.Execute(new TileDefinition(rect, 1000.0, 1000.0), job, progress);

            Assert.Equal(2, result.NumRows);
            Assert.Equal(3, result.NumColumns);
            Assert.Equal(6, result.Results.Count);
            Assert.Same(job, result.Job);
            Assert.Equal(1000.0, result.VerticalStep_m);
            var grid = new Wgs84Grid(rect, 1000.0, 1000.0);
            // Each tile result is the path to one grid point, so its last study point must match
            // that grid point, in the order Wgs84Grid lists them.
            for (int i = 0; i < 6; i++)
            {
                var end = result.Results[i].Results.Last().Point;
                Assert.True(grid.Grid[i].Equals(end.Point), "grid point " + i);
            }
            // The site's own grid point gives a path with a single study point; index 1 is the
            // next point east, 1000 m away.
            Assert.Single(result.Results[0].Results);                        // the site's own grid point
            Assert.Equal(1000.0, result.Results[1].Results.Single().Point.Distance_m, 0);
            Assert.Equal(200.0, result.Results[5].Results.Single().Result.Value);
            Assert.Equal(Tuple.Create(6, 6), progress.Reports.Last());
        }

        [Fact]
        public void SurfaceFeaturePreProcessor_RaisesObstructionsOnThePathBeforeTheModelRuns()
        {
            var site = Jobs.Site();
            // The extent corners lie 3000 m away on the diagonals, about 2121 m east and north, so
            // the feature 5000 m east is filtered out even though its 4900 m radius would cover
            // the path.
            var extent = new GeoBoundingBox(site.Location.TranslateTo(315.0, 3000.0));
            extent.Add(site.Location.TranslateTo(135.0, 3000.0));
            var features = new ListSurfaceFeatureSource(
                new Feature(site.Location.TranslateTo(90.0, 500.0), 20.0, 50.0, SurfaceFeatureType.KnifeEdgeObstruction),
                new Feature(site.Location.TranslateTo(90.0, 800.0), 10.0, 150.0, SurfaceFeatureType.Clutter),
                new Feature(site.Location.TranslateTo(270.0, 300.0), 30.0, 100.0, SurfaceFeatureType.Vegetation),   // behind the site
                new Feature(site.Location.TranslateTo(90.0, 5000.0), 40.0, 4900.0, SurfaceFeatureType.Clutter));   // outside the extent
            using (var pre = new SurfaceFeatureStudyPathPreProcessor(features, extent))
            {
                var job = Jobs.Job(Terrain(), site, pre: pre);
                var path = new Wgs84ConstantAzimuthPath(site.Location, 90.0, 1000.0, 100.0);

                var result = PathStudyEngine.Execute(job, path, 100.0, new ProgressLog());

                // On 100 m samples, the knife edge at 500 m with a 50 m radius raises only the 500
                // m point by 20 m, and the clutter at 800 m with a 150 m radius raises 700, 800
                // and 900 m by 10 m. The vegetation 300 m west of the site stays 200 m from the
                // path start, beyond its 100 m radius.
                Assert.Equal(new[] { 0.0, 0, 0, 0, 0, 20, 0, 10, 10, 10, 0 }, path.Path.Select(p => p.Point.ObstructionHeight_m));
                // The model reads terrain plus obstruction, so these are 200 + 20 and 200 + 10.
                Assert.Equal(220.0, result.Results.Single(r => r.Point.Distance_m == 500.0).Result.Value);
                Assert.Equal(210.0, result.Results.Single(r => r.Point.Distance_m == 800.0).Result.Value);
            }
        }

        [Fact]
        public void LulcLossTable_GivesTheLossPerCodeAndZeroForUnlistedCodes()
        {
            // Code 22 is not in the dictionary, so its loss is 0; the single-value table returns
            // its one loss for every byte from 0 to 255.
            var table = new LulcLossTable(new Dictionary<byte, double> { { 21, 3.5 }, { 255, 9.0 } });
            Assert.Equal(3.5, table.LookupLoss_dB(21));
            Assert.Equal(9.0, table.LookupLoss_dB(255));
            Assert.Equal(0.0, table.LookupLoss_dB(22));
            Assert.All(Enumerable.Range(0, 256), b => Assert.Equal(2.0, LulcLossTable.CreateSingleValueTable(2.0).LookupLoss_dB((byte)b)));
        }
    }
}
