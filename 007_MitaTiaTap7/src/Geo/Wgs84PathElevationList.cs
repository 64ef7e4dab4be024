/*
 * Presents one double per point of a path list as a read-only IList<double>, working each value
 * out on read through the virtual ValueOf, so later changes to the points or to the list's length
 * show at once. The indexer, the enumerator, IndexOf, Contains and CopyTo all go through ValueOf,
 * and every member that would change the list throws InvalidOperationException. A subclass changes
 * the value shown only by overriding ValueOf.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Live read-only view of the ground elevations (Elevation_m) of a path's points, index for
    /// index; an elevation lookup that changes a point shows here at once.
    /// </summary>
    public class Wgs84PathElevationList : IList<double>
    {
        /// <summary>
        /// Kept as the reference that was passed in and read on every access, so edits to this list
        /// or to its points show through the view.
        /// </summary>
        private readonly IList<IWgs84PathPoint> _path;

        public Wgs84PathElevationList(IList<IWgs84PathPoint> path)
        {
            path.ThrowIfNull();
            _path = path;
        }

        /// <summary>
        /// The value this view shows for one point.
        /// </summary>
        protected virtual double ValueOf(IWgs84PathPoint pathPoint)
        {
            return pathPoint.Point.Elevation_m;
        }

        public double this[int index]
        {
            // The underlying list checks the index. The setter always throws, which keeps the view
            // in line with IsReadOnly returning true.
            get { return ValueOf(_path[index]); }
            set { throw new InvalidOperationException("List is readonly"); }
        }

        public int Count
        {
            get { return _path.Count; }
        }

        public bool IsReadOnly
        {
            get { return true; }
        }

        public IEnumerator<double> GetEnumerator()
        {
            // Select is deferred, so each value is worked out only as the enumeration reaches it;
            // a point changed during the enumeration shows its new value.
            return _path.Select(ValueOf).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public int IndexOf(double item)
        {
            // A linear scan with double.Equals, so NaN matches NaN, unlike ==, and the first match
            // wins. For example, elevations [10, 12, 10] give 0 when searching for 10.
            for (int i = 0; i < Count; i++)
                if (this[i].Equals(item))
                    return i;
            return -1;
        }

        public bool Contains(double item)
        {
            return IndexOf(item) >= 0;
        }

        public void CopyTo(double[] array, int arrayIndex)
        {
            // Nothing checks the array length first: an array shorter than arrayIndex + Count
            // throws from the array indexer after the earlier slots have been written.
            for (int i = 0; i < Count; i++)
                array[arrayIndex + i] = this[i];
        }

        /// <summary>
        /// Add, Clear, Insert, Remove and RemoveAt all throw, so Count only changes when the
        /// underlying path list changes.
        /// </summary>
        public void Add(double item)
        {
            throw new InvalidOperationException("List is readonly");
        }

        public void Clear()
        {
            throw new InvalidOperationException("List is readonly");
        }

        public void Insert(int index, double item)
        {
            throw new InvalidOperationException("List is readonly");
        }

        public bool Remove(double item)
        {
            throw new InvalidOperationException("List is readonly");
        }

        public void RemoveAt(int index)
        {
            throw new InvalidOperationException("List is readonly");
        }
    }
}
