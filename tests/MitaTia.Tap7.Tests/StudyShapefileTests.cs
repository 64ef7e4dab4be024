/*
 * Checks that the shapefile builder chosen for a study writes radial results as a point layer and
 * tile results as square polygons, and that the polygon filter keeps only points inside one named
 * feature. Mocked studies and results go into the module's ShapefileBuilderFactory. Read then
 * reopens each written file through the vector source factory. It copies the layer into a
 * LayerData snapshot, so the assertions run after the source is disposed. The "Geo" collection
 * gives every test one shared GeoFixture, and xUnit runs the tests of a collection one at a time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Domain.Project;
using MitaTia.Tap7.Domain.Project.CoverageArea;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel;
using MitaTia.Tap7.Study;
using MitaTia.Tap7.Study.Tile;
using Moq;
using Xunit;

namespace MitaTia.Tap7.Tests
{
    [Collection("Geo")]
    public class StudyShapefileTests
    {
        private readonly GeoFixture _fx;
        public StudyShapefileTests(GeoFixture fx) { _fx = fx; }

        /// <summary>
        /// Only CoverageAreaSettings.Geometry is set up, and Moq builds the intermediate settings
        /// mock on its own. Across the tests only the geometry's interface changes, and the layer
        /// type that gets written follows it.
        /// </summary>
        private static ICoverageStudy Study(ICoverageGeometry geometry)
        {
            var study = new Mock<ICoverageStudy>();
            study.Setup(s => s.CoverageAreaSettings.Geometry).Returns(geometry);
            return study.Object;
        }

        /// <summary>
        /// Builds a point whose field is 80 minus the loss, to match the fixed 80 dBu free-space
        /// value. For example, a loss of 120.5 gives a field of -40.5. Distance (1000 m) and
        /// elevation (250 m) stay the same for every point.
        /// </summary>
        private static IStudyPointResult PointResult(double x, double y, double az, double loss)
        {
            var pathPoint = new Mock<IWgs84PathPoint>();
            pathPoint.Setup(p => p.Point).Returns(new Wgs84Point(x, y, 250.0));
            pathPoint.Setup(p => p.Azimuth_deg).Returns(az);
            pathPoint.Setup(p => p.Distance_m).Returns(1000.0);
            var result = new Mock<IStudyPointResult>();
            result.Setup(r => r.Point).Returns(pathPoint.Object);
            // Mock.Of with a predicate sets both members: Value returns the loss and
            // IsValueLoss_dB returns true.
            result.Setup(r => r.Result).Returns(Mock.Of<IPropagationModelResult>(m => m.Value == loss && m.IsValueLoss_dB));
            result.Setup(r => r.Freespace).Returns(Mock.Of<IFreespaceResult>(m => m.FreespaceField_dBu == 80.0));
            result.Setup(r => r.Field_dBu).Returns(80.0 - loss);
            return result.Object;
        }

        /// <summary>
        /// Puts every point on one path, so the builder sees a single IStudyPathResult.
        /// </summary>
        private static IList<IStudyPathResult> Paths(params IStudyPointResult[] points) =>
            new List<IStudyPathResult> { Mock.Of<IStudyPathResult>(p => p.Results == points.ToList()) };

        /// <summary>
        /// Turns every enumerable into an array inside the using block, because the layer cannot be
        /// read once its source is disposed. A feature without a Loss_dB value reads as 0.0.
        /// </summary>
        private LayerData Read(string path)
        {
            using (var src = _fx.Module.VectorSourceFactory.CreateSource(path))
            {
                var layer = src.Layers.Single();
                return new LayerData
                {
                    Type = layer.Schema.GeometryType,
                    Fields = layer.Schema.FieldDefinitions.Select(d => d.Name).ToArray(),
                    Loss = layer.Features.Select(f => f.GetField("Loss_dB").GetValue(0.0)).ToArray(),
                    Extent = layer.Extent
                };
            }
        }

        private class LayerData
        {
            public Geo.Vector.VectorGeometryType Type;
            public string[] Fields;
            public double[] Loss;
            public IGeoBoundingBox Extent;
        }

        [Fact]
        public void RadialStudy_BuildsPointShapefile()
        {
            var path = _fx.NewPath("radial.shp");
            // The two points lie at longitudes -100 and -99.9, so the written layer's extent must
            // be 0.1 degrees wide.
            var result = Mock.Of<IStudyResult>(r => r.Results == Paths(PointResult(-100, 40, 90, 120.5), PointResult(-99.9, 40, 90, 130.25)));

            using (var b = _fx.Module.ShapefileBuilderFactory.CreateBuilder(Study(Mock.Of<IRadialCoverageGeometry>()), result, "radial", path))
                b.Build(result);

            var data = Read(path);
            Assert.Equal(Geo.Vector.VectorGeometryType.Point, data.Type);
            Assert.Equal(new[] { "Az_deg", "Lat_deg", "Lon_deg", "Dist_m", "Elev_m", "FSpace_dBu", "Field_dBu", "Loss_dB" }, data.Fields);
            Assert.Equal(new[] { 120.5, 130.25 }, data.Loss);
            Assert.Equal(0.1, data.Extent.Width_deg, 6);
        }

        [Fact]
        public void TileStudy_BuildsSquaresSizedByTheGridStep()
        {
            var path = _fx.NewPath("tile.shp");
            // There is one point, with a horizontal step of 0.02 and a vertical step of 0.01. Its
            // square must therefore span exactly 0.02 by 0.01 degrees, which is the whole layer
            // extent.
            var result = Mock.Of<ITileStudyResult>(r => r.Results == Paths(PointResult(-100, 40, 0, 99.0)) && r.HorizontalStep_deg == 0.02 && r.VerticalStep_deg == 0.01);
            var factory = _fx.Module.ShapefileBuilderFactory;

            using (var b = factory.CreateBuilder(Study(Mock.Of<ITileCoverageGeometry>()), result, "tile", path))
                b.Build(result);

            var data = Read(path);
            Assert.Equal(Geo.Vector.VectorGeometryType.Polygon, data.Type);
            Assert.Equal(new[] { 99.0 }, data.Loss);
            Assert.Equal(0.02, data.Extent.Width_deg, 6);
            Assert.Equal(0.01, data.Extent.Height_deg, 6);
            // A tile geometry paired with a plain IStudyResult, which has no step values, makes
            // CreateBuilder throw NotImplementedException.
            Assert.Throws<NotImplementedException>(() => factory.CreateBuilder(Study(Mock.Of<ITileCoverageGeometry>()), Mock.Of<IStudyResult>(), "tile", _fx.NewPath("x.shp")));
        }

        [Fact]
        public void PolygonFilter_IncludesPointsInsideTheNamedPolygon()
        {
            // With a half-width of 0.5, square B covers longitudes -98.5 to -97.5 and latitudes
            // 39.5 to 40.5.
            var path = VectorTests.WriteSquares(_fx, 0.5, ("A", -100, 40), ("B", -98, 40));

            // The padded field name " NAME " is expected to still find the NAME field.
            using (var filter = new PolygonShapefileStudyPointFilter(path, " NAME ", "B"))
            {
                // The point (-98.2, 40.3) lies inside B. The point (-100, 40) is the centre of A,
                // so it falls outside the named polygon.
                Assert.True(filter.Include(new Wgs84Point(-98.2, 40.3)));
                Assert.False(filter.Include(new Wgs84Point(-100, 40)));
            }
            // When no feature has the value "C", construction still succeeds, but Include throws
            // ArgumentNullException.
            using (var none = new PolygonShapefileStudyPointFilter(path, "NAME", "C"))
                Assert.Throws<ArgumentNullException>(() => none.Include(new Wgs84Point(-98, 40)));
        }
    }
}
