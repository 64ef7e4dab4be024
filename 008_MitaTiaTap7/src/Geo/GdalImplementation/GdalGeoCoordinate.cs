/*
 * Represents a mutable X/Y point bound to a spatial reference, with value-style equality and
 * cloning. Two coordinates are equal only when they share the same spatial reference instance and
 * their X and Y values differ by less than 1e-323. Clones copy X and Y but keep the same spatial
 * reference object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Text;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalGeoCoordinate : ICoordinate, ICloneable
    {
        #region CONSTRUCTORS
        /// <summary>
        /// The constructor demands the GDAL-specific reference type, while the property exposes
        /// only the general interface.
        /// </summary>
        internal GdalGeoCoordinate(IGdalSpatialReference srs)
        {
            srs.ThrowIfNull(nameof(srs));
            this.Srs = srs;
        }
        #endregion

        #region PUBLIC MEMBERS

        public double X { get; set; }

        public double Y { get; set; }

        public ISpatialReference Srs { get; protected set; }

        object ICloneable.Clone()
        {
            return this.Clone();
        }

        public ICoordinate Clone()
        {
            // The spatial reference is shared with the original, not duplicated, so the clone
            // passes the reference-identity check in Equals.
            var coord = new GdalGeoCoordinate(this.Srs as IGdalSpatialReference)
            {
                X = this.X,
                Y = this.Y
            };
            return coord;
        }

        public override string ToString()
        {
            var out0 = new StringBuilder();
            // The format puts the reference name ahead of the coordinates, for example
            // "GdalGeoCoordinate: [name] (1.5, 2)".
            out0.AppendFormat("{0}: [{3}] ({1}, {2})", GetType().Name, X, Y, this.Srs.Name);
            return out0.ToString();
        }

        public override bool Equals(object obj) 
        {
            if (obj == null) return false;
            var that = obj as GdalGeoCoordinate;
            if (null == that) return false;
            // An object that implements ICoordinate but is not a GdalGeoCoordinate was already
            // rejected above, even if the ICoordinate overload would accept it.
            return this.Equals((ICoordinate)that);
        }

        public bool Equals(ICoordinate c)
        {
            if (null == c) return false;
            // This is a reference comparison, so two distinct reference objects that describe the
            // same system compare unequal.
            if (c.Srs != this.Srs) return false;
            var dx = this.X - c.X;
            var dy = this.Y - c.Y;
            var isEquals = (Math.Abs(dx) < 1e-323) && (Math.Abs(dy) < 1e-323);
            return isEquals;
        }

        public override int GetHashCode()
        {
            // The hash comes from the identity of the shared spatial reference, so equal instances
            // always hash alike.
            return RuntimeHelpers.GetHashCode(this.Srs);
        }

        #endregion // PUBLIC MEMBERS

    }


}
