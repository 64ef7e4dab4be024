namespace MitaTia.Tap7.Study.Tile
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using MitaTia.Tap7.Common.Utility.Extensions;
    using MitaTia.Tap7.Geo;

    /// <summary>
    /// Studies a tile: one path from the transmit site to each point of the tile's grid, each
    /// studied at its end point, in the grid's row-major order (south to north, west to east).
    /// </summary>
    /// <seealso cref="PathStudyEngine"/>
    public class TileStudyEngine
    {
        /// <summary>
        /// Runs the study over every grid point of the tile. A false return from progress stops
        /// the run; the results so far are returned.
        /// </summary>
        public static ITileStudyResult Execute(ITileDefinition tile, IStudyJobParameters job, IStudyProgress progress)
        {
            tile.ThrowIfNull();
            job.ThrowIfNull();
            progress.ThrowIfNull();
            StudyJobParameters.ValidateJob(job);

            var grid = new Wgs84Grid(tile.GeoCalc, tile.Rectangle, tile.HorizontalStep_m, tile.VerticalStep_m);
            int total = grid.Grid.Count;
            progress.ReportProgress(0, total, TimeSpan.Zero);

            var results = new List<IStudyPathResult>(total);
            var pathProgress = new ProgressInterceptor();
            var step_m = job.TopographicParameters.ElevationSamplingStep_m;
            bool go = true;
            var timer = new Stopwatch();
            timer.Start();
            for (int i = 0; go && i < total; i++)
            {
                var path = new Wgs84ConstantAzimuthPath(job.TransmitFacility.Location, grid.Grid[i], step_m);
                // A grid point on the site itself gives a one-point path, studied at one step.
                IStudyPathResult result = PathStudyEngine.Execute(job, path, Math.Max(path.Distance_m, step_m), pathProgress);
                IStudyPathPostProcessorResult postProcResult = job.PathPostProcessor.Evaluate(result);
                if (postProcResult != null)
                {
                    result = new StudyPathResult(result.JobParameters, result.Results, result.Path, result.StudyPointStep_m, postProcResult, result.Timers);
                }
                results.Add(result);
                go = progress.ReportProgress(i + 1, total, timer.Elapsed);
            }
            timer.Stop();

            return new TileStudyResult(job, tile, results, grid.NumRows, grid.NumColumns,
                                       grid.HorizontalStep_m, grid.VerticalStep_m, grid.HorizontalStep_deg, grid.VerticalStep_deg);
        }

        private class ProgressInterceptor : IStudyProgress
        {
            public bool ReportProgress(int i, int n, TimeSpan elapsed)
            {
                return true;
            }
        }
    }
}
