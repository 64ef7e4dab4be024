/*
 * Checks the table, interpolation and read-only list helpers by their public results. Over a
 * three-point curve it checks lookups, linear and log-10 interpolation, and clamping outside the
 * keys. It also checks the bounds of the lower-entry search. For the list wrapper, it checks that
 * the wrapper shows later changes to the wrapped list and refuses writes.
 */
using System;
using System.Collections.Generic;
using MitaTia.Tap7.Common.Collections;
using MitaTia.Tap7.Common.Math;
using Xunit;

namespace MitaTia.Tap7.Common.Tests
{
    public class CollectionsTests
    {
        /// <summary>
        /// The pairs are given out of order, but the SortedDictionary keeps its keys ascending
        /// (10→0, 100→10, 1000→30), so Key(0) is 10 and the last pair is 1000→30.
        /// </summary>
        private static InterpolatableTable Curve()
        {
            return new InterpolatableTable(new SortedDictionary<double, double> { { 100, 10 }, { 10, 0 }, { 1000, 30 } });
        }

        [Fact]
        public void TablesLookUpAndInterpolate()
        {
            var t = Curve();
            // 55 lies halfway between keys 10 and 100, so linear interpolation gives halfway
            // between 0 and 10, which is 5.
            Assert.Equal(5.0, t.LinearInterpolate(55), 9);
            // log10 of sqrt(1000) is 1.5, halfway between log10 10 = 1 and log10 100 = 2, so the
            // result is again 5; sqrt(100000) has log10 2.5, halfway from 100 to 1000, giving 20.
            Assert.Equal(5.0, t.Log10Interpolate(System.Math.Sqrt(1000)), 9);
            Assert.Equal(20.0, t.Log10Interpolate(System.Math.Sqrt(100000)), 9);
            Assert.Equal(10.0, t.Key(0));
            Assert.Equal(1000.0, t.LastKey);
            Assert.Equal(30.0, t.LastValue);
            // The input 2 lies midway between 1 and 3, so the result lies midway between 13 and
            // 20: 16.5.
            Assert.Equal(16.5, LinearInterpolator.Interpolate(1, 13, 3, 20, 2), 9);

            var list = new List<string> { "a", "b" };
            // The wrapper reads through to the list it was given, so the "c" added afterwards
            // shows in it at index 2.
            IList<object> ro = new ReadonlyList<object, string>(list);
            list.Add("c");
            Assert.Equal(new object[] { "a", "b", "c" }, ro);
            Assert.Equal(2, ro.IndexOf("c"));
        }

        [Fact]
        public void InterpolationClampsOutsideTheKeys()
        {
            var t = Curve();
            // Inputs at or past either end give that end's value: -5 is below key 10 and log10 1 =
            // 0 is below log10 10 = 1, giving 0; 1000 is the last key and 1e6 lies past it, giving
            // 30.
            Assert.Equal(0.0, t.LinearInterpolate(-5));
            Assert.Equal(0.0, t.Log10Interpolate(1));
            Assert.Equal(30.0, t.LinearInterpolate(1000));
            Assert.Equal(30.0, t.Log10Interpolate(1e6));
            // Going by these results, 0 below the first x (1) gives 13, and 9 above the second (3)
            // gives 20.
            Assert.Equal(13.0, LinearInterpolator.Interpolate(1, 13, 3, 20, 0));
            Assert.Equal(20.0, LinearInterpolator.Interpolate(1, 13, 3, 20, 9));
        }

        [Fact]
        public void TableSearchKeepsItsBoundsAndListStaysReadOnly()
        {
            var t = new Table<double, double>(new SortedDictionary<double, double> { { 0, 1 }, { 10, 2 }, { 20, 3 }, { 30, 4 } });
            // The result is the index of the last key not above the value: 25 gives 2 (key 20),
            // and an exact key such as 0 or 20 gives its own index. A value below the first key,
            // or at or above the last key 30, throws.
            Assert.Equal(2, t.FindLowerTableEntry(25));
            Assert.Equal(0, t.FindLowerTableEntry(0));
            Assert.Equal(2, t.FindLowerTableEntry(20));
            Assert.Throws<ArgumentOutOfRangeException>(() => t.FindLowerTableEntry(-1));
            Assert.Throws<ArgumentOutOfRangeException>(() => t.FindLowerTableEntry(30));
            Assert.Throws<ArgumentOutOfRangeException>(() => t.Key(4));

            IList<object> ro = new ReadonlyList<object, string>(new List<string> { "a" });
            Assert.Throws<InvalidOperationException>(() => ro.Add("b"));
            Assert.Throws<InvalidOperationException>(() => ro[0] = "b");
            // Looking up an int in a list of strings finds nothing and does not throw.
            Assert.Equal(-1, ro.IndexOf(1));
            Assert.False(ro.Contains(1));
            Assert.Throws<ArgumentNullException>(() => new ReadonlyList<object, string>(null));
        }
    }
}
