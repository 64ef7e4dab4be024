/*
 * Tests the WGS84 point and path types, bounding boxes, grids, and the metres-per-degree
 * calculators. Points are built as (longitude, latitude[, elevation]). Paths are checked for their
 * step distances, their live elevation views and their search and interpolation helpers. Several
 * checks run one operation and then its inverse, such as TranslateTo then BearingTo, so each step
 * checks the other.
 */
using System;
using System.Linq;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Extensions;
using Xunit;

namespace MitaTia.Tap7.Core.Tests.Unit
{
    public class GeoTests
    {
        [Fact]
        public void Wgs84Point_TranslateThenBearingReturnsDistanceAndAzimuth()
        {
            var start = new Wgs84Point(-100.0, 40.0);
            // TranslateTo takes an azimuth then a distance in metres; BearingTo reverses it,
            // giving forward azimuth, back azimuth and distance.
            var end = start.TranslateTo(60.0, 25000.0);
            double az, back, dist;
            start.BearingTo(end, out az, out back, out dist);
            Assert.Equal(25000.0, dist, 3);
            Assert.Equal(60.0, az, 6);
            Assert.InRange(back, 240.0, 241.0);                      // meridians converge going east
            // one degree of latitude at the equator is 110574 m on WGS84
            Assert.Equal(1.0, new Wgs84Point(0, 0).TranslateTo(0, 110574.0).Latitude_deg, 3);
            // At 25 km the flat-earth shortcut stays within 0.1% of the ellipsoid distance.
            Assert.InRange(start.FlatEarthDistanceTo(end), dist * 0.999, dist * 1.001);
            // 0.002 degree of longitude across the 180 degree meridian, at the equator
            Assert.InRange(new Wgs84Point(179.999, 0).FlatEarthDistanceTo(new Wgs84Point(-179.999, 0)), 222.0, 223.0);
            // The second argument is latitude, and 91 is out of range.
            Assert.Throws<ArgumentOutOfRangeException>(() => new Wgs84Point(0, 91));
        }

        [Fact]
        public void ConstantAzimuthPath_StepsFromTheStartAndEndsExactlyAtTheEndPoint()
        {
            var start = new Wgs84Point(-100.0, 40.0, 100.0);
            // Start point, azimuth, length and step: points fall at every multiple of the step,
            // then at the end point, even though 900 + 300 would pass it.
            var path = new Wgs84ConstantAzimuthPath(start, 90.0, 1000.0, 300.0);
            Assert.Equal(new[] { 0.0, 300.0, 600.0, 900.0, 1000.0 }, path.Path.Select(p => p.Distance_m));
            Assert.All(path.Path, p => Assert.Equal(90.0, p.Azimuth_deg));
            double az, back, dist;
            start.BearingTo(path.EndPt.Point, out az, out back, out dist);
            Assert.Equal(1000.0, dist, 3);

            // an intermediate point within 1% of a step of the end is replaced by the end point
            Assert.Equal(new[] { 0.0, 300.0, 601.0 }, new Wgs84ConstantAzimuthPath(start, 90.0, 601.0, 300.0).Path.Select(p => p.Distance_m));

            // the two-point form takes azimuth and length from the end points
            var back2 = new Wgs84ConstantAzimuthPath(path.EndPt.Point, start, 500.0);
            // Going east at latitude 40 over 1 km, the return heading lands within 0.1 degree of
            // 270, with points at 0, 500 and the end.
            Assert.Equal(270.0, back2.Azimuth_deg, 1);
            Assert.Equal(3, back2.Path.Count);
        }

        [Fact]
        public void PathElevationLists_AreLiveViewsOfThePoints()
        {
            var path = new Wgs84ConstantAzimuthPath(new Wgs84Point(10, 10), 0.0, 200.0, 100.0);
            // Both lists are taken before the point changes below and still show them, so they
            // read the points whenever they are indexed.
            var elevations = path.ElevationList;
            var withObstruction = path.ElevationPlusObstructionList;
            path.Path[1].Point.Elevation_m = 50.0;
            path.Path[1].Point.ObstructionHeight_m = 7.0;
            Assert.Equal(50.0, elevations[1]);
            // This list adds each point's obstruction height to its elevation: 50 + 7.
            Assert.Equal(57.0, withObstruction[1]);
            Assert.Equal(new[] { 0.0, 57.0, 0.0 }, withObstruction.ToArray());
            // The views are read only; writing through them throws.
            Assert.Throws<InvalidOperationException>(() => elevations[0] = 1.0);
        }

        [Fact]
        public void PathExtensions_FindIndexesAndInterpolateElevation()
        {
            var path = new Wgs84ConstantAzimuthPath(new Wgs84Point(10, 10), 45.0, 1000.0, 250.0);
            // Points lie at 0, 250, 500, 750 and 1000 m with elevations 0, 10, 20, 30 and 40.
            for (int i = 0; i < path.Path.Count; i++) path.Path[i].Point.Elevation_m = 10.0 * i;
            // The first argument limits the search to that many points from the start; a distance
            // equal to a point's distance counts as a match.
            Assert.Equal(2, path.FindIndexOfFirstGreaterOrEqual(5, 400.0));
            Assert.Equal(2, path.FindIndexOfFirstGreaterOrEqual(5, 500.0));
            Assert.Equal(-1, path.FindIndexOfFirstGreaterOrEqual(3, 600.0));   // only the first 3 points count
            Assert.Equal(1, path.FindIndexOfLastLessOrEqual(5, 400.0));
            // No point lies at or below -1 m, so -1 signals that nothing was found.
            Assert.Equal(-1, path.FindIndexOfLastLessOrEqual(5, -1.0));
            // 400 m is 150/250 of the way from 250 m (10) to 500 m (20): 10 + 0.6 * 10 = 16; past
            // the end the last elevation, 40, is kept.
            Assert.Equal(16.0, path.LinearInterpolateElevationAlongPathAt(400.0), 9);
            Assert.Equal(40.0, path.LinearInterpolateElevationAlongPathAt(2000.0), 9);
            Assert.Equal(0.0, path.LinearInterpolateElevationAlongPathAt(0.0), 9);
        }

        [Fact]
        public void GeoBoundingBox_GrowsContainsUnitesAndInflates()
        {
            var box = new GeoBoundingBox();
            Assert.True(box.IsEmpty);
            // An empty box contains no point.
            Assert.False(box.Contains(new Wgs84Point(0, 0)));
            box.Add(new Wgs84Point(10, 20));
            box.Add(new Wgs84Point(12, 18));
            // TopLeft holds the smallest longitude and largest latitude; BottomRight holds the
            // largest longitude and smallest latitude.
            Assert.Equal(10.0, box.TopLeft.Longitude_deg);
            Assert.Equal(20.0, box.TopLeft.Latitude_deg);
            Assert.Equal(12.0, box.BottomRight.Longitude_deg);
            Assert.Equal(18.0, box.BottomRight.Latitude_deg);
            Assert.True(box.Contains(new Wgs84Point(12, 19)));          // edges count
            Assert.False(box.Contains(new Wgs84Point(12.1, 19)));
            Assert.Equal(11.0, box.Center_deg.Longitude_deg, 9);
            Assert.Equal(19.0, box.Center_deg.Latitude_deg, 9);

            var other = new GeoBoundingBox(new Wgs84Point(11.5, 18.5));
            other.Add(new Wgs84Point(14, 15));
            Assert.True(box.Intersects(other));
            box.Union(other);
            // After the union, longitude spans 10..14 (width 4) and latitude 15..20 (height 5).
            Assert.Equal(4.0, box.Width_deg, 9);
            Assert.Equal(5.0, box.Height_deg, 9);
            // The ring starts at top-left, goes south, then east, then north, and closes at its
            // first corner.
            Assert.Equal("POLYGON(( 10 20, 10 15, 14 15, 14 20, 10 20 ))", box.ToWellKnownTextPolygon());

            // a corner with no elevation yet (the double.MinValue marker) is copied as it is
            var bare = new Wgs84Point(1, 2);
            bare.ElevationDescriptor.Elevation_m = double.MinValue;
            Assert.Equal(double.MinValue, new GeoBoundingBox(bare).TopLeft.Elevation_m);
        }

        [Fact]
        public void Wgs84Grid_LaysRowsSouthToNorthAndColumnsWestToEast()
        {
            var calc = new Tap7GeoCalc();
            var box = new GeoBoundingBox(new Wgs84Point(0.0, 0.0));
            // The far corner lies 2.5 km east and 1.5 km north, using metres per degree near the
            // equator, so 1 km steps fit 3 columns (0, 1, 2 km) and 2 rows (0, 1 km).
            box.Add(new Wgs84Point(2.5 * 1000.0 / calc.CalcMetersPerDegLongitude(0.0005), 1.5 * 1000.0 / calc.CalcMetersPerDegLatitude(0.0005)));
            var grid = new Wgs84Grid(calc, box, 1000.0, 1000.0);
            Assert.Equal(2, grid.NumRows);
            Assert.Equal(3, grid.NumColumns);
            Assert.Equal(6, grid.Grid.Count);
            // The grid fills row by row from the south: index 2 ends the first row two steps east,
            // and index 3 starts the second row one step north.
            Assert.Equal(0.0, grid.Grid[0].Latitude_deg);
            Assert.Equal(grid.VerticalStep_deg, grid.Grid[3].Latitude_deg, 12);
            Assert.Equal(2 * grid.HorizontalStep_deg, grid.Grid[2].Longitude_deg, 12);
            Assert.Throws<ArgumentOutOfRangeException>(() => new Wgs84Grid(box, 0.0, 1000.0));
            // A zero step and an empty box are both rejected.
            Assert.Throws<ArgumentException>(() => new Wgs84Grid(new GeoBoundingBox(), 1.0, 1.0));
        }

        [Fact]
        public void GeoCalcs_GiveMetresPerDegree()
        {
            // The two calculators give different metres per degree at the equator; the static
            // Wgs84Point helper matches Tap7GeoCalc.
            ITapGeoCalc tap6 = new Tap6GeoCalc(), tap7 = new Tap7GeoCalc();
            Assert.Equal(110567.2, tap6.CalcMetersPerDegLatitude(0.0), 1);
            Assert.Equal(111320.7, tap6.CalcMetersPerDegLongitude(0.0), 1);
            Assert.Equal(110574.3, tap7.CalcMetersPerDegLatitude(0.0), 1);
            Assert.Equal(111319.5, tap7.CalcMetersPerDegLongitude(0.0), 1);
            Assert.Equal(tap7.CalcMetersPerDegLongitude(60.0), Wgs84Point.CalcMetersPerDegLongitude(60.0), 6);
            // At 60 degrees a degree of longitude is just over half its length at the equator, as
            // cos 60 = 0.5 is slightly exceeded on the ellipsoid.
            Assert.InRange(tap7.CalcMetersPerDegLongitude(60.0) / tap7.CalcMetersPerDegLongitude(0.0), 0.5, 0.502);
        }
    }
}
