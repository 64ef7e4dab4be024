using System;

namespace MitaTia.Tap7.Common.Utility
{
    /// <summary>
    /// A range of values from Min to Max; each end may be inclusive or exclusive.
    /// </summary>
    public class NumericRange<T> where T : IComparable<T>
    {
        public NumericRange(T min, bool minInclusive, T max, bool maxInclusive)
        {
            Min = min;
            MinInclusive = minInclusive;
            Max = max;
            MaxInclusive = maxInclusive;
        }

        public T Min { get; private set; }
        public bool MinInclusive { get; private set; }
        public T Max { get; private set; }
        public bool MaxInclusive { get; private set; }

        /// <summary>True when <paramref name="value"/> lies within the range, honouring each end's inclusiveness.</summary>
        public bool InRange(T value)
        {
            int lo = value.CompareTo(Min);
            int hi = value.CompareTo(Max);
            return (MinInclusive ? lo >= 0 : lo > 0) && (MaxInclusive ? hi <= 0 : hi < 0);
        }
    }
}
