/*
 * Chooses a shapefile builder from the study's coverage geometry. Radial and target geometries
 * both get a point builder. Tile geometry gets a polygon builder only when the result is also a
 * tile result, and any other combination throws NotImplementedException.
 */
using System;
using MitaTia.Tap7.Domain.Project;
using MitaTia.Tap7.Domain.Project.CoverageArea;
using MitaTia.Tap7.Study.Tile;

namespace MitaTia.Tap7.Study {

    /// <summary>
    /// StudyResultShapefileBuilderFactory
    /// </summary>
    public class StudyResultShapefileBuilderFactory : IStudyResultShapefileBuilderFactory {
        /// <summary>
        /// Checks run in order: radial, then target, then tile. A geometry that matches an earlier
        /// check never reaches a later one.
        /// </summary>
        public IStudyResultShapefileBuilder CreateBuilder(ICoverageStudy study, IStudyResult studyResult, string layerName, string path) {
            var radialGeometry = study.CoverageAreaSettings.Geometry as IRadialCoverageGeometry;
            if(radialGeometry != null) {
                return new PointStudyResultShapefileBuilder(study, layerName, path);
            }

            var targetGeometry = study.CoverageAreaSettings.Geometry as ITargetCoverageGeometry;
            if(targetGeometry != null) {
                return new PointStudyResultShapefileBuilder(study, layerName, path);
            }

            var tileGeometry = study.CoverageAreaSettings.Geometry as ITileCoverageGeometry;
            var tileStudyResult = studyResult as ITileStudyResult;
            // Both conditions are needed, because the tile builder's constructor rejects a result
            // that is not a tile result.
            if(tileGeometry != null && tileStudyResult != null) {
                return new TileStudyResultShapefileBuilder(study, studyResult, layerName, path);
            }

            throw new NotImplementedException();
        }
    }
}
