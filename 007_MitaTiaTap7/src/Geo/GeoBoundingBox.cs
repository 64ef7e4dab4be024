using System;
using System.Collections.Generic;
using System.Text;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility.Extensions;
using NLog;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    ///     Implements <see cref="IGeoBoundingBox"/>
    /// </summary>
    public class GeoBoundingBox : IGeoBoundingBox, IEquatable<IGeoBoundingBox>
    {
        // object state...
        private IWgs84Point _topLeft;                               /* Lat/Lon (in degrees) of upper-left corner    */
        /// <summary>
        /// Both corners are null together (empty) or set together; IsEmpty tests only _topLeft.
        /// </summary>
        private IWgs84Point _bottomRight;                           /* Lat/Lon (in degrees) of lower-right corner   */

        #region constructor(s)...
        /// <summary>
        /// Initializes a new instance of the <see cref="GeoBoundingBox"/> class.
        /// </summary>
        public GeoBoundingBox()
        {
            // Do nothing
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeoBoundingBox"/> class.
        /// </summary>
        /// <param name="pt">Assumes the geodetic point that circumscribes a box.</param>
        public GeoBoundingBox(IWgs84Point pt)
        {
            pt.ThrowIfNull("pt");   // not really necessary; Add() automagically validates input.
            Add(pt);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeoBoundingBox"/> class.
        /// </summary>
        /// <param name="pts">Assumes the list of geodetic points circumscribe a box.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public GeoBoundingBox(ICollection<IWgs84Point> pts)
        {
            pts.ThrowIfNull("pts");
            Add(pts);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="GeoBoundingBox"/> class.
        /// </summary>
        /// <param name="box">Initializes this instance to have the same extent as that provided.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public GeoBoundingBox(IGeoBoundingBox box)
        {
            box.ThrowIfNull();

            // An empty source box adds nothing, so the copy stays empty too.
            if (!box.IsEmpty)
            {
                Add(box.TopLeft);
                Add(box.BottomRight);
            }
        }
        #endregion

        #region IGeoBoundingBox interface members...
        /// <summary>
        /// Gets the top-left corner (northwest corner), as a position on the WGS84 ellipsoid.
        /// </summary>
        public IWgs84Point TopLeft
        {
            get
            {
                return _topLeft;
            }
        }

        /// <summary>
        /// Gets the bottom-right corner (southeast corner), as a position on the WGS84 ellipsoid.
        /// </summary>
        public IWgs84Point BottomRight
        {
            get
            {
                return _bottomRight;
            }
        }

        /// <summary>
        /// Converts this instance to a Well Known Text (WKT) Polygon string.
        /// </summary>
        /// <returns></returns>
        /// <remarks> Reference: http://en.wikipedia.org/wiki/Well-known_text </remarks>
        public String ToWellKnownTextPolygon()
        {
            // An empty box still gives the polygon wrapper, with no points inside it.
            var b = new StringBuilder("POLYGON(( ");
            if (!IsEmpty)
            {
                // X is longitude and Y is latitude, so each WKT point is written longitude first.
                // The corners go NW, SW, SE, NE and back to NW.
                AddWellKnownTextPolygonPoint(b, TopLeft.X_deg, TopLeft.Y_deg, false);
                AddWellKnownTextPolygonPoint(b, TopLeft.X_deg, BottomRight.Y_deg, false);
                AddWellKnownTextPolygonPoint(b, BottomRight.X_deg, BottomRight.Y_deg, false);
                AddWellKnownTextPolygonPoint(b, BottomRight.X_deg, TopLeft.Y_deg, false);
                AddWellKnownTextPolygonPoint(b, TopLeft.X_deg, TopLeft.Y_deg, true);    // Need closed-loop for Well Known Text Polygon.
            }
            b.Append(" ))");
            return b.ToString();
        }

        private void AddWellKnownTextPolygonPoint(StringBuilder sb, double xDeg, double yDeg, bool lastPoint)
        {
            sb.Append(xDeg.ToString(System.Globalization.CultureInfo.InvariantCulture));
            sb.Append(" ");
            sb.Append(yDeg.ToString(System.Globalization.CultureInfo.InvariantCulture));
            if (!lastPoint) sb.Append(", ");
        }

        /// <summary>
        /// Adds a geodetic position.
        /// </summary>
        /// <param name="pt">Position to add.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void Add(IWgs84Point pt)
        {
            pt.ThrowIfNull("pt");
            // A single point goes through the collection overload, so the first-point setup lives
            // in one place only.
            var list = new List<IWgs84Point>();
            list.Add(pt);
            Add(list);
        }

        /// <summary>
        /// Adds a collection of geodetic positions.
        /// </summary>
        /// <param name="pts">Points to add.</param>
        /// <exception cref="ArgumentNullException"></exception>
        public void Add(ICollection<IWgs84Point> pts)
        {
            pts.ThrowIfNull("pts");

            foreach (var geoPos in pts)
            {
                // The first point sets both corners. Each corner is a separate new object, so the
                // Max/Min writes below never change the other corner.
                if (IsEmpty)
                {
                    _topLeft = new Wgs84Point(geoPos);
                    _bottomRight = new Wgs84Point(geoPos);
                }
                else
                {
                    // Notes...
                    // Y_deg ~ Latitude      (north/south)
                    // X_deg ~ Longitude     (east/west)

                    // (top-left corner can only expand toward north & west)
                    _topLeft.Y_deg = Math.Max(_topLeft.Y_deg, geoPos.Y_deg);     // North.
                    // Example: a box at lon 10..20 with a point at lon 5 moves the west edge to 5.
                    // The east edge stays at 20.
                    _topLeft.X_deg = Math.Min(_topLeft.X_deg, geoPos.X_deg);     // West.

                    // (bottom-right corner can only expand toward south & east)
                    _bottomRight.Y_deg = Math.Min(_bottomRight.Y_deg, geoPos.Y_deg); // South.
                    _bottomRight.X_deg = Math.Max(_bottomRight.X_deg, geoPos.X_deg); // East.
                }
            }
        }

        /// <summary>
        /// Expand this extent to include the specified extent.
        /// </summary>
        /// <param name="box"></param>
        public void Union(IGeoBoundingBox box)
        {
            box.ThrowIfNull();      // required

            if (!box.IsEmpty)
            {
                Add(box.TopLeft);
                Add(box.BottomRight);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is empty or has not been initialized.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this instance is empty; otherwise, <c>false</c>.
        /// </value>
        public Boolean IsEmpty
        {
            get
            {
                // This is only true before the first Add. No member here clears the corners again.
                return (_topLeft == null);
            }
        }

        /// <summary>
        /// Determines whether this instance contains the specified geodetic coordinate.
        /// </summary>
        /// <param name="pt">The position.</param>
        /// <returns>
        ///   <c>true</c> if the specified position is contained by this instance; otherwise, <c>false</c>.
        /// </returns>
        public Boolean Contains(IWgs84Point pt)
        {
            // Edges count as inside: a point on any border returns true.
            if (IsEmpty) return false;

            Boolean inBox = false;

            // Longitude east-west (X-axis)...
            if ((pt.X_deg >= _topLeft.X_deg) &&
                (pt.X_deg <= _bottomRight.X_deg))
            {
                // Latitude north-south (Y-axis)...
                if ((pt.Y_deg <= _topLeft.Y_deg) &&
                    (pt.Y_deg >= _bottomRight.Y_deg))
                {
                    // Inside box of region of interest...
                    inBox = true;
                }
            }

            return inBox;
        }

        /// <summary>
        /// Determines whether this instance intersects with another bounding box.
        /// </summary>
        /// <param name="box">The <see cref="GeoBoundingBox" /> to compare.</param>
        public Boolean Intersects(IGeoBoundingBox box)
        {
            
            // Assuming origin in center:
            // Are the centers close enough to indicate intersection?

            Boolean inBox = false;

            // Two boxes intersect when the gap between their centers is less than half their
            // summed size on both axes. Example: widths 10 and 6 with centers 7 apart give 7 < 8,
            // so they intersect. Because the test is strict, boxes that only share an edge do not
            // intersect. A null box throws here.
            var ptHere = Center_deg;
            var ptThere = box.Center_deg;

            // Latitude north-south (Y-axis). 
            // Longitude east-west (X-axis).
            if ( (Math.Abs(ptHere.X_deg - ptThere.X_deg) < Math.Abs((Width_deg + (box.Width_deg)) / 2)) &&
               (Math.Abs(ptHere.Y_deg - ptThere.Y_deg) < Math.Abs((Height_deg + (box.Height_deg)) / 2)) )
            {
                // Inside box of region of interest...
                inBox = true;
            }

            return inBox;
        }

        /// <summary>
        /// Gets the center of this instance, in degrees...
        /// </summary>
        public IWgs84Point Center_deg
        {
            get
            {
                // This is half the span plus the SE corner. Example: lon -10..20 gives 15 + -10 =
                // 5.
                var x = (_topLeft.X_deg - _bottomRight.X_deg) / 2;
                var y = (_topLeft.Y_deg - _bottomRight.Y_deg) / 2;
                return new Wgs84Point(x + _bottomRight.X_deg, y + _bottomRight.Y_deg);
            }
        }

        /// <summary>
        /// Gets the width (min to max longitude), in degrees.
        /// </summary>
        public Double Width_deg
        {
            get
            {
                return Math.Abs(_bottomRight.X_deg - _topLeft.X_deg);
            }
        }

        /// <summary>
        /// Gets the height (min to max latitude), in degrees.
        /// </summary>
        public Double Height_deg
        {
            get
            {
                return Math.Abs(_topLeft.Y_deg - _bottomRight.Y_deg);
            }
        }

        /// <summary>
        /// Inflate (expand) or deflate (contract) this extent from the center of the extent 
        /// by the specified x and y values, returning the new extent as a new instance.
        /// </summary>
        /// <param name="x_deg">Longitude value added or subtracted from this extent, defined in degrees.</param>
        /// <param name="y_deg">Latitude value added or subtracted from this extent, defined in degrees.</param>
        /// <returns></returns>
        /// <exception cref="ArgumentOutOfRangeException"></exception>
        public IGeoBoundingBox Inflate(Double x_deg, Double y_deg)
        {
            // An empty box inflates to a box centered on 0,0. Example: (2, 1) gives lon -2..2 and
            // lat -1..1.
            if (IsEmpty)
            {
                var newBox = new GeoBoundingBox();
                newBox.Add(new Wgs84Point(x_deg, y_deg));
                newBox.Add(new Wgs84Point(-x_deg, -y_deg));
                return newBox;
            }

            // A deflate that would shrink the box by its whole width or more (each side moves by the
            // value) is ignored (set to 0) and logged, so the box cannot turn inside out.
            if ((x_deg < 0.0) && (Math.Abs(x_deg) * 2 >= Width_deg))
            {
                LogManager.GetCurrentClassLogger().Warn("Deflate extent x = {0} is larger than current extent = {1}", x_deg, Width_deg);
                x_deg = 0.0;
            }

            if ((y_deg < 0.0) && (Math.Abs(y_deg) * 2 >= Height_deg))
            {
                LogManager.GetCurrentClassLogger().Warn("Deflate extent y = {0} is larger than current extent = {1}", y_deg, Height_deg);
                y_deg = 0.0;
            }

            var ext = new GeoBoundingBox();
            // NW moves west by x and north by y. SE moves east by x and south by y. Negative
            // values shrink the box.
            ext.Add(InflatePoint(TopLeft, -x_deg, y_deg, "TopLeft"));
            ext.Add(InflatePoint(BottomRight, x_deg, -y_deg, "BottomRight"));
            return ext;
        }

        private Wgs84Point InflatePoint(IWgs84Point pt, Double x_deg, Double y_deg, String tag)
        {
            var x = pt.X_deg + x_deg;
            // A corner axis that would leave the valid range keeps its old value. Only that axis
            // is affected, and the other axis still moves.
            if (!Ranges.Longitude_deg.InRange(x))
            {
                LogManager.GetCurrentClassLogger().Warn("Inflate point {0} result x = {1} is larger than max longitude", tag, x);
                x = pt.X_deg;
            }

            var y = pt.Y_deg + y_deg;
            if (!Ranges.Latitude_deg.InRange(y))
            {
                LogManager.GetCurrentClassLogger().Warn("Inflate point {0} result y = {1} is larger than max latitude", tag, y);
                y = pt.Y_deg;
            }

            return new Wgs84Point(x, y);
        }
        #endregion

        #region IEquatable members ...
        /// <summary>
        /// Determines whether the specified <see cref="IGeoBoundingBox"/> is equal 
        /// to the current <see cref="IGeoBoundingBox"/>.
        /// </summary>
        /// <param name="other">An <see cref="IGeoBoundingBox"/> implementation to compare with this object.</param>
        /// <returns> true if <paramref name="other" /> is of the same type and represents the same value; otherwise, false.</returns>
        public bool Equals(IGeoBoundingBox other)
        {
            if (other == null) return false;

            // Two empty boxes are equal. An empty box never equals a non-empty one.
            if (IsEmpty && (other.IsEmpty)) return true;
            if (IsEmpty && (!other.IsEmpty)) return false;
            if ((!IsEmpty) && (other.IsEmpty)) return false;

            var eq = TopLeft.Equals(other.TopLeft) && BottomRight.Equals(other.BottomRight);
            return eq;
        }
        #endregion

        #region object overrides ...
        /// <summary>
        /// Returns a <see cref="String" /> that represents this instance.
        /// </summary>
        /// <returns></returns>
        public override String ToString ()
        {
            var b = new StringBuilder ();
            b.AppendLine ("GeoBoundingBox");
            if (!IsEmpty)
            {
                b.AppendFormat ("   Top-left     {0}", TopLeft);
                b.AppendFormat ("   Bottom-right {0}", BottomRight);
            }
            return b.ToString ();
        }
        #endregion
    }
}
