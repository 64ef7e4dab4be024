/*
 * Writes tile study results as square polygons in a shapefile. The constructor requires the result
 * to be a tile result, keeps it for its step sizes, and creates a polygon layer. For each point,
 * SetGeometry draws a cell of one horizontal step by one vertical step centred on that point.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Domain.Project;
using MitaTia.Tap7.Geo.Shapefile;
using System;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study {
    internal class TileStudyResultShapefileBuilder : StudyResultShapefileBuilderBase {

        #region Constructors
        public TileStudyResultShapefileBuilder(ICoverageStudy study, IStudyResult studyResult, string layerName, string path) {
            study.ThrowIfNull();
            studyResult.ThrowIfNull();
            layerName.ThrowIfNull();
            path.ThrowIfNull();

            // in fact, studyResult should also contain tile defn info
            _tileDefn = studyResult as Tile.ITileStudyResult;
            // Without a tile result there are no step sizes for SetGeometry to use.
            if(_tileDefn==null) throw new ArgumentException("Result is not a tile");

            // the actual shapefile
            _shapefileBuilder.Create(layerName, ShapefileGeometry.Polygon, path);
        }
        #endregion

        /// <summary>
        /// The cell spans half a step on each side of the point. For example, with x=10, y=20, a
        /// horizontal step of 0.5 and a vertical step of 0.25, the corners run from (9.75, 20.125)
        /// to (10.25, 19.875).
        /// </summary>
        protected override void SetGeometry(IStudyPointResult studyPointResult, ShapefileFeature feature) {
            double x = studyPointResult.Point.Point.X_deg;
            double y = studyPointResult.Point.Point.Y_deg;

            // tile extents
            var halfHorzStep = _tileDefn.HorizontalStep_deg / 2;
            var halfVertStep = _tileDefn.VerticalStep_deg / 2;

            // upper left
            var pointUL = new Wgs84Point(x - halfHorzStep, y + halfVertStep);
            var pointUR = new Wgs84Point(x + halfHorzStep, y + halfVertStep);
            var pointLR = new Wgs84Point(x + halfHorzStep, y - halfVertStep);
            var pointLL = new Wgs84Point(x - halfHorzStep, y - halfVertStep);

            // The ring repeats the first corner to close it. It runs upper left, upper right,
            // lower right, lower left, which is clockwise, the order the shapefile format uses for
            // outer rings.
            var points = new List<IWgs84Point>() { pointUL, pointUR, pointLR, pointLL, pointUL };
            feature.SetPolygonGeometry(points);
        }

        #region Fields
        private readonly Tile.ITileStudyResult _tileDefn;
        #endregion
    }
}
