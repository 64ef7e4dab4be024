using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;
using OsgeoOSR = OSGeo.OSR;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Wraps up the OSGeo.OSR.CoordinateTransformation
    /// </summary>
    internal class GdalCoordinateTransform : IGdalCoordinateTransform, ICoordinateTransform
    {
        #region Constructor
        /// <summary>
        /// Both spatial references are required, and the OSR transformation is built once here and
        /// reused for every Transform call.
        /// </summary>
        internal GdalCoordinateTransform(IGdalSpatialReference fromSrs,
                                         IGdalSpatialReference toSrs)
        {
            fromSrs.ThrowIfNull("fromSrs");
            toSrs.ThrowIfNull("toSrs");
            FromSrs = fromSrs;
            ToSrs = toSrs;
            CreateTransform(fromSrs, toSrs);
        }

        private void CreateTransform(IGdalSpatialReference fromSrs, IGdalSpatialReference toSrs)
        {
            OsrXform = new OsgeoOSR.CoordinateTransformation(fromSrs.OsrSrs, toSrs.OsrSrs);
        }

        #endregion
        #region Public Properties
        /// <summary>
        /// The OSR transformation object
        /// </summary>
        public OsgeoOSR.CoordinateTransformation OsrXform { get; protected set; }

        #endregion
        #region ICoordinateTransform Members

        /// <summary>
        /// Spatial reference we're transforming from
        /// </summary>
        public ISpatialReference FromSrs { get; protected set; }
        /// <summary>
        /// Spatial reference we're transforming to
        /// </summary>
        public ISpatialReference ToSrs { get; protected set; }

        /// <summary>
        /// Transforms a coordinate from one spatial reference to another
        /// </summary>
        /// <param name="pt">Point to transform</param>
        /// <returns>The coordinate in the target spatial reference</returns>
        public ICoordinate Transform(ICoordinate pt)
        {
            // Compares references, not values: a point whose reference is equal to FromSrs but is
            // a different instance is still rejected.
            if ((object)pt.Srs != (object)FromSrs)
            {
                throw new ArgumentException("Point is not in the 'from' spatial system");
            }
            // TransformPoint writes x, y and z into this array, so it needs three slots even
            // though only x and y are kept.
            double[] xy = new double[3];
            // Z is passed as 0 and the transformed height is dropped, so results are
            // two-dimensional.
            OsrXform.TransformPoint(xy, pt.X, pt.Y, 0);

            ICoordinate newPt = ToSrs.CreateCoordinate(xy[0], xy[1]);
            return newPt;
        }

        /// <summary>
        /// Transforms an array of coordinates from one spatial reference to another
        /// </summary>
        /// <param name="pts">Coordinates to transform</param>
        /// <returns>List of converted coordinates in the target spatial reference</returns>
        public IList<ICoordinate> Transform(IList<ICoordinate> pts)
        {
            // the .net transform points actually only deals with one point at a time,
            // but the underlying API let's us transform multiple points in a single call
            // better than doing simple point at a time transforms
            double[] x = new double[pts.Count];
            double[] y = new double[pts.Count];
            double[] z = new double[pts.Count];
            // Every point is checked before anything is transformed, so one null or foreign point
            // fails the whole list with no partial output.
            for (int i = 0; i < pts.Count; i++)
            {
                ICoordinate pt = pts[i];
                pt.ThrowIfNull("Null point in transform point list");
                if ((object)pt.Srs != (object)FromSrs) throw new ArgumentException("Point is not in the 'from' spatial system");
                x[i] = pt.X;
                y[i] = pt.Y;
                z[i] = 0;
            }

            // Transforms the arrays in place in one call; an empty list gives a count of zero and
            // an empty result.
            OsrXform.TransformPoints(x.Length, x, y, z);
            IList<ICoordinate> newPts = new List<ICoordinate>(x.Length);
            for (int i = 0; i < x.Length; i++)
            {
                // Output keeps the input order, one coordinate per input point.
                newPts.Add(ToSrs.CreateCoordinate(x[i], y[i]));
            }
            return newPts;
        }
        #endregion
    }
}
