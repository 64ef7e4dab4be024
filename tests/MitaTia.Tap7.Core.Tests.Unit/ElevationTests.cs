/*
 * Tests three ways of reading an elevation from a raster, choosing between several elevation
 * sources, and choosing between land-use (LULC) sources. Interpolate takes a column then a row
 * position in cell units, as the expected values show: (1.4, 0.6) picks cells[1, 1] = 50. Each
 * interpolator keeps a Status from its last lookup, and ResetState is called before lookups whose
 * Status is checked. The multi-source tests use small filled grids and bounding boxes of known
 * extent, placed so each lookup point falls in a chosen subset of sources.
 */
using System;
using System.Collections.Generic;
using MitaTia.Tap7.Geo;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class ElevationTests
    {
        // cell (x, y) holds cells[y, x]; the last cell is no-data
        private static readonly GridElevationSource Raster = new GridElevationSource(0.0, 3.0, 1.0, new float[,]
        {
            { 10, 20, 30 },
            { 40, 50, 60 },
            { 70, 80, -9999 },
        });

        [Fact]
        public void ClosestPointInterpolator_RoundsToTheNearestCellAndKeepsNoDataUnsatisfied()
        {
            var ip = new ElevationClosestPointInterpolator();
            Assert.Equal(50.0, ip.Interpolate(Raster, 1.4, 0.6));
            Assert.Equal(RasterInterpolationStatus.FullySatisfied, ip.Status);
            Assert.Equal(60.0, ip.Interpolate(Raster, 1.5, 1.0));          // .5 rounds away from zero
            // Clears the status left by the earlier lookups before the no-data case is checked.
            ip.ResetState();
            // 2.2, 2.2 rounds to column 2, row 2, the no-data cell.
            Assert.Equal(-9999.0, ip.Interpolate(Raster, 2.2, 2.2));        // the source's no-data value
            Assert.Equal(RasterInterpolationStatus.NoData, ip.Status);
            // The returned value is the source's -9999, while InterpolatedValue holds
            // double.MinValue as its no-data marker.
            Assert.Equal(double.MinValue, ip.InterpolatedValue);
        }

        [Fact]
        public void TruncatedPointInterpolator_TakesTheCellHoldingThePosition()
        {
            var ip = new ElevationTruncatedPointInterpolator();
            // 1.9, 0.9 truncates to column 1, row 0: cells[0, 1] = 20, where rounding would give
            // 60.
            Assert.Equal(20.0, ip.Interpolate(Raster, 1.9, 0.9));
            Assert.Equal(RasterInterpolationStatus.FullySatisfied, ip.Status);
            var clone = ip.Clone();
            // A clone starts at NoData instead of copying the FullySatisfied status.
            Assert.Equal(RasterInterpolationStatus.NoData, clone.Status);
            // The truncating interpolator returns no-data outside the raster, while the FCC one
            // throws for a position off the raster.
            Assert.Equal(-9999.0, clone.Interpolate(Raster, 5.0, 0.0));          // outside the raster
        }

        [Fact]
        public void FccInterpolator_BlendsFourCellCentresAndDegradesAroundNoData()
        {
            var ip = new ElevationFccInterpolator();
            // 0.7 of the way from column 0 to 1 and 0.3 from row 0 to 1: 10 + 0.7 * 10 + 0.3 * 30
            Assert.Equal(26.0, ip.Interpolate(Raster, 1.2, 0.8), 4);
            Assert.Equal(RasterInterpolationStatus.FullySatisfied, ip.Status);
            ip.ResetState();
            Assert.Equal(50.0, ip.Interpolate(Raster, 2.0, 2.0), 4);      // the no-data corner is dropped
            Assert.Equal(RasterInterpolationStatus.Degraded, ip.Status);
            ip.ResetState();
            Assert.Equal(60.0, ip.Interpolate(Raster, 2.9, 1.8), 4);      // sits in the cell it is nearest to
            Assert.Throws<ArgumentOutOfRangeException>(() => ip.Interpolate(Raster, -0.1, 0.0));
        }

        [Fact]
        public void ElevationMultiSource_PrefersTheFinestSourceThatHasData()
        {
            // Coarse covers -101..-99 by 39..41 with 0.5 cells; fine covers -100.2..-99.8 by
            // 39.8..40.2; holes covers -99.6..-99.2 and has only no-data cells.
            var coarse = new GridElevationSource(-101.0, 41.0, 0.5, Fill(4, 100f), pixelWidth: 2.0);
            var fine = new GridElevationSource(-100.2, 40.2, 0.1, Fill(4, 200f), pixelWidth: 1.0);
            var holes = new GridElevationSource(-99.6, 40.2, 0.1, Fill(4, -9999f), pixelWidth: 0.5);
            // The sources go in as coarse, holes, fine, so the choice is not by argument order.
            var multi = Jobs.Elevation(coarse, holes, fine);
            Assert.False(multi.IsEmpty);

            IElevationSource from;
            Assert.Equal(200.0, multi.Lookup_m(new Wgs84Point(-100.0, 40.0), new ElevationClosestPointInterpolator(), out from));
            Assert.Same(fine, from);
            Assert.Equal(100.0, multi.Lookup_m(new Wgs84Point(-99.5, 40.0), new ElevationClosestPointInterpolator(), out from));
            Assert.Same(coarse, from);                                      // the finer source held no data there
            // -100.9, 39.3 lies only in the coarse grid.
            Assert.Equal(100.0, multi.Lookup_m(new Wgs84Point(-100.9, 39.3), new ElevationClosestPointInterpolator()));
            // -102.5 lies in none of the grids, so the source's NoData value comes back and the
            // out source is null.
            Assert.Equal(multi.NoData, multi.Lookup_m(new Wgs84Point(-102.5, 40.0), new ElevationClosestPointInterpolator(), out from));
            Assert.Null(from);
            // The three lookups that found data count as FullySatisfied; the miss does not.
            Assert.Equal(3, multi.GetStatusCount(RasterInterpolationStatus.FullySatisfied));
            // With no sources added a lookup throws instead of returning NoData.
            Assert.Throws<InvalidOperationException>(() => new ElevationMultiSource().Lookup_m(new Wgs84Point(0, 0), new ElevationClosestPointInterpolator()));
        }

        [Fact]
        public void LulcMultiSource_PicksTheSourceThatCoversThePoint()
        {
            var wide = new GeoBoundingBox(new Wgs84Point(-101.0, 41.0));
            wide.Add(new Wgs84Point(-99.0, 39.0));
            var small = new GeoBoundingBox(new Wgs84Point(-100.2, 40.2));
            small.Add(new Wgs84Point(-99.8, 39.8));
            var forest = new BoxLulcSource(wide, 41, pixelWidth: 2.0);
            var urban = new BoxLulcSource(small, 21, pixelWidth: 1.0);
            var multi = new LulcMultiSource();
            multi.Add(new List<ILulcSource> { forest, urban });

            ILulcSource from;
            // -100, 40 lies in both boxes, and the source with the smaller pixel width wins.
            Assert.Equal(21, multi.Lookup_m(new Wgs84Point(-100.0, 40.0), out from));
            Assert.Same(urban, from);
            Assert.Equal(41, multi.Lookup_m(new Wgs84Point(-99.5, 39.5), out from));
            Assert.Same(forest, from);
            // -98.5 lies east of both boxes.
            Assert.Equal(multi.NoData, multi.Lookup(new Wgs84Point(-98.5, 40.0)));
        }

        /// <summary>
        /// Builds an n by n grid with every cell set to value, indexed [y, x] like Raster.
        /// </summary>
        private static float[,] Fill(int n, float value)
        {
            var cells = new float[n, n];
            for (int y = 0; y < n; y++) for (int x = 0; x < n; x++) cells[y, x] = value;
            return cells;
        }
    }
}
