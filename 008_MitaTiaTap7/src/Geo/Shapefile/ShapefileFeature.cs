/*
 * Wraps one OGR feature that belongs to a ShapefileBuilder and lets callers fill its fields and
 * geometry before handing it back to the builder. The builder supplies the geometry type. Each
 * geometry setter rejects shapes that do not match that type. Field values, point geometry and
 * polygon geometry are set on the wrapped feature. Save passes the feature to the builder's layer.
 * Dispose then disposes the wrapped feature.
 */
using System;
using System.Collections.Generic;
using OSGeo.OGR;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.Shapefile
{
    public class ShapefileFeature : IDisposable
    {
        /// <summary>
        /// Owned by this wrapper and disposed in DisposeManagedResources.
        /// </summary>
        private readonly Feature _feature;
        private readonly ShapefileBuilder _shapefile;

        /// <summary>
        /// For internal construction only.
        /// </summary>
        internal ShapefileFeature( ShapefileBuilder shapefile, Feature feature )
        {
            _feature = feature;
            _shapefile = shapefile;
        }

        public ShapefileGeometry GeometryType
        {
            // Read from the builder on each call. The geometry setters check it before building
            // anything.
            get { return _shapefile.GeometryType; }
        }

        public void SetField( string fieldName, int value )
        {
            fieldName.ThrowIfNull();
            // GetFieldIndex returns -1 for a name not defined on the layer. The name is checked
            // before writing so that an unknown name throws instead of writing nothing.
            if (_feature.GetFieldIndex( fieldName ) == -1)
                throw new InvalidOperationException( String.Concat( "Field name not found: ", fieldName ) );
            _feature.SetField( fieldName, value );
        }

        public void SetField( string fieldName, double value )
        {
            fieldName.ThrowIfNull();
            if (_feature.GetFieldIndex( fieldName ) == -1)
                throw new InvalidOperationException( String.Concat( "Field name not found: ", fieldName ) );
            _feature.SetField( fieldName, value );
        }

        public void SetField( string fieldName, string value )
        {
            fieldName.ThrowIfNull();
            // Unlike the numeric overloads, a null value is rejected here.
            value.ThrowIfNull();
            if (_feature.GetFieldIndex( fieldName ) == -1)
                throw new InvalidOperationException( String.Concat( "Field name not found: ", fieldName ) );
            _feature.SetField( fieldName, value );
        }

        /// <summary>
        /// Save feature to shapefile.
        /// </summary>
        public void Save()
        {
            // Must follow the field and geometry setters. Changes made after Save are not passed
            // to the builder by this method.
            _shapefile.AddFeatureToLayer( _feature );
        }

        public void SetPointGeometry( IWgs84Point pt )
        {
            // Throws InvalidOperationException when the builder's type is anything other than
            // Point.
            Validate.Require<InvalidOperationException>( GeometryType == ShapefileGeometry.Point, "Point geometry requires Point shapefile geometry type" );
            pt.ThrowIfNull();
            var GeometryOgr = new Geometry( GeometryType.ToOgrGeometryType() );
            GeometryOgr.AddPoint( pt.X_deg, pt.Y_deg, 0.0 );
            // The Directly variant hands the new geometry to the feature, so it is not disposed
            // here.
            _feature.SetGeometryDirectly( GeometryOgr );
        }

        public void SetPolygonGeometry( IList<IWgs84Point> pts )
        {
            Validate.Require<InvalidOperationException>( GeometryType == ShapefileGeometry.Polygon, "Polygon geometry requires Polygon shapefile geometry type" );
            pts.ThrowIfNull();
            // Needs three or more points. The ring is closed automatically below, so callers need
            // not repeat the first point.
            Validate.Require<ArgumentException>( pts.Count > 2, "Polygon geometry requires at least 2 points" );
            var subGeom = new Geometry( wkbGeometryType.wkbLinearRing );
            foreach (var p in pts)
            {
                subGeom.AddPoint( p.X_deg, p.Y_deg, 0.0 );
            }
            // Appends the first point when the ring is open. Example: A, B, C becomes A, B, C, A.
            subGeom.CloseRings();
            var geom = new Geometry( wkbGeometryType.wkbPolygon );
            // The ring becomes the polygon's outer ring, and the polygon then goes to the feature.
            // Both are handed over without copying.
            geom.AddGeometryDirectly( subGeom );
            _feature.SetGeometryDirectly( geom );
        }

        #region Dispose pattern

        private bool IsDisposed
        {
            get;
            set;
        }

        /// <summary>
        /// See http:// msdn.microsoft.com/en-us/library/b1yfkh5e%28VS.71%29.aspx
        /// </summary>
        public void Dispose()
        {
            Dispose( true );
            GC.SuppressFinalize( this );
        }

        /// <summary>
        /// Dispose of this object's resources.
        /// </summary>
        /// <param name="isDisposing">A boolean value indicating whether the method has been called from Dispose (true). 
        /// If the method has been called from the finalizer (false, the default), then other objects should not be referenced because they may have already been finalized.</param>
        protected virtual void Dispose( bool isDisposing )
        {
            try
            {
                // The flag set in finally makes a second Dispose call a no-op, so the feature is
                // disposed at most once.
                if (!IsDisposed)
                {
                    if (isDisposing)
                    {
                        // dispose-only, i.e. non-finalizable logic
                        DisposeManagedResources();
                    }

                    // shared cleanup logic
                    DisposeUnmanagedResources();
                }
            }
            finally
            {
                IsDisposed = true;
            }
        }

        private void DisposeManagedResources()
        {
            _feature.Dispose();
        }

        private void DisposeUnmanagedResources()
        {
        }
        #endregion
    }
}
