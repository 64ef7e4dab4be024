/*
 * Writes study results to a point shapefile, one feature per result located at the result's point.
 * Field handling and the write loop live in the base class.
 */
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Domain.Project;
using MitaTia.Tap7.Geo.Shapefile;

namespace MitaTia.Tap7.Study {
    internal class PointStudyResultShapefileBuilder : StudyResultShapefileBuilderBase {

        #region Constructors
        /// <summary>
        /// The base constructor has already created _shapefileBuilder, so Create can be called on
        /// it here.
        /// </summary>
        public PointStudyResultShapefileBuilder(ICoverageStudy study, string layerName, string path) {
            study.ThrowIfNull();
            layerName.ThrowIfNull();
            path.ThrowIfNull();

            // the actual shapefile
            _shapefileBuilder.Create(layerName, ShapefileGeometry.Point, path);
        }
        #endregion        

        /// <summary>
        /// Places the feature at the result's own position.
        /// </summary>
        protected override void SetGeometry(IStudyPointResult studyPointResult, ShapefileFeature feature) {
            feature.SetPointGeometry(studyPointResult.Point.Point);
        }
    }
}
