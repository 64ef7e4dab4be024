/*
 * Turns study results into shapefile features; subclasses choose the geometry. Add defines the
 * attribute columns on the first result it sees, then writes one feature per result with the
 * shared columns and a geometry supplied by SetGeometry. Build walks every path result and every
 * point result in order and passes each to Add. The shapefile must already be created by the
 * subclass constructor before anything is added. Dispose releases the underlying builder.
 */
using System;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Geo.Shapefile;

namespace MitaTia.Tap7.Study {
    internal abstract class StudyResultShapefileBuilderBase : IStudyResultShapefileBuilder, IDisposable {

        #region Constructors
        protected StudyResultShapefileBuilderBase() {
            _shapefileBuilder = new ShapefileBuilder();
        }
        #endregion

        #region IStudyResultShapefileBuilder Members
        /// <summary>
        /// Columns must exist before the first feature is written, so the first call defines them
        /// from this result.
        /// </summary>
        public virtual void Add(IStudyPointResult studyPointResult) {
            if(!_haveAddedFeatures) {
                AddFields(studyPointResult);
            }

            // Each feature is saved and then disposed before the next is created.
            using(var feature = _shapefileBuilder.CreateNewFeature()) {
                // The point is cast to IWgs84PathPointBasic for azimuth and distance; if it does
                // not implement that interface, the cast throws InvalidCastException.
                feature.SetField(ShapefileSchema.Azimuth_deg.Name, ((IWgs84PathPointBasic)studyPointResult.Point).Azimuth_deg);
                feature.SetField(ShapefileSchema.Latitude_deg.Name, studyPointResult.Point.Point.Latitude_deg);
                feature.SetField(ShapefileSchema.Longitude_deg.Name, studyPointResult.Point.Point.Longitude_deg);
                feature.SetField(ShapefileSchema.Distance_m.Name, ((IWgs84PathPointBasic)studyPointResult.Point).Distance_m);
                feature.SetField(ShapefileSchema.Elevation_m.Name, studyPointResult.Point.Point.Elevation_m);
                feature.SetField(ShapefileSchema.FreespaceField_dBu.Name, studyPointResult.Freespace.FreespaceField_dBu);
                feature.SetField(ShapefileSchema.Field_dBu.Name, studyPointResult.Field_dBu);
                // Written under whichever column AddFields chose from the first result, even if
                // later results differ in IsValueLoss_dB.
                feature.SetField(_valueFieldAttribute.Name, studyPointResult.Result.Value);

                SetGeometry(studyPointResult, feature);
                feature.Save();
            }
        }

        /// <summary>
        /// Defines seven fixed real columns, then one value column whose name depends on the
        /// result. Loss results get Loss_dB, and anything else gets Value. The choice is stored in
        /// _valueFieldAttribute so that Add can write to the matching column.
        /// </summary>
        protected virtual void AddFields(IStudyPointResult studyPointResult) {
            _shapefileBuilder.AddRealField(ShapefileSchema.Azimuth_deg.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.Latitude_deg.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.Longitude_deg.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.Distance_m.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.Elevation_m.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.FreespaceField_dBu.Name);
            _shapefileBuilder.AddRealField(ShapefileSchema.Field_dBu.Name);
            
            if(studyPointResult.Result.IsValueLoss_dB) {
                _valueFieldAttribute = ShapefileSchema.Loss_dB;
            } else {
                _valueFieldAttribute = ShapefileSchema.Value;
            }

            _shapefileBuilder.AddRealField(_valueFieldAttribute.Name);
            // Setting this flag keeps later calls to Add from defining the columns again.
            _haveAddedFeatures = true;
        }

        /// <summary>
        /// Results are written in nesting order, path by path and then point by point within each
        /// path.
        /// </summary>
        public virtual void Build(IStudyResult studyResult) {
            foreach(var pathResult in studyResult.Results) {
                foreach(var pointResult in pathResult.Results) {
                    Add(pointResult);
                }
            }
        }
        #endregion

        /// <summary>
        /// Called for each feature before it is saved.
        /// </summary>
        protected abstract void SetGeometry(IStudyPointResult studyPointResult, ShapefileFeature feature);

        #region IDisposable Members
        public void Dispose() {            
            _shapefileBuilder.Dispose();
        }
        #endregion

        #region Fields
        protected readonly ShapefileBuilder _shapefileBuilder;
        protected bool _haveAddedFeatures;
        protected ShapefileSchemaAttribute _valueFieldAttribute;
        #endregion
    }
}
