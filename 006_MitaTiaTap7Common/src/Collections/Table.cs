using NLog;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MitaTia.Tap7.Common.Collections {
    //------------------------------------------------------------------------------------------/
    // Class:
    //		Table
    //
    // Description:
    //		This class provides the O(log n) standard Table interface using Binary Search.
    //
    //------------------------------------------------------------------------------------------/

    public class Table<TKey, TValue> where TKey : IComparable<TKey> where TValue : IComparable<TValue> {
        
        //Private Properties: Instance variables 
        private readonly TKey[] _keys;
        private readonly TValue[] _values;

        //Constructor: Converted Dictionary to Key and Value arrays

        public Table(SortedDictionary<TKey, TValue> dictionary) {
             // SortedDictionary yields keys in ascending order, which the binary search relies on;
             // index i of both arrays is one entry.
             _keys = dictionary.Keys.ToArray();
             _values = dictionary.Values.ToArray();  
        }

        //Computed Properties : Number of Keys or Values 
        public int Count {
            get { return _keys.Length; }
        }

        // return the indexed key or value. Verify index is not out of bounds
        public TKey Key(int index) {
            // Only the upper bound is checked; a negative index throws from the array access
            // instead.
            if (index >= Count) throw new System.ArgumentOutOfRangeException();
            return _keys[index];
        }

        public TValue Value(int index) {
            if (index >= Count) throw new System.ArgumentOutOfRangeException();
            return _values[index];
        }

        //returns the lastIndex
        public int LastIndex {
            get { return Count - 1; }
        }

        //return the last Key and Value
        public TKey LastKey {
            // An empty table throws IndexOutOfRangeException here, as does FindLowerTableEntry.
            get { return _keys[Count - 1]; }
        }

        public TValue LastValue {
            get { return _values[Count - 1]; }
        }

        public IEnumerable<TKey> GetEnumerableKeys() {
            return _keys.AsEnumerable();
        }

        public IEnumerable<TValue> GetEnumerableValues() {
            return _values.AsEnumerable(); 
        }

        // Verify Key is within Array bounds - Then BinarySearch for lower table Entry. then log result. 
        public int FindLowerTableEntry(TKey key) {
            // Valid keys satisfy keys[0] <= key < keys[last], so a neighbour at index+1 always
            // exists.
            if (key.CompareTo(_keys[0]) < 0) throw new System.ArgumentOutOfRangeException("key", "Key less than first key.");
            if (key.CompareTo(LastKey) >= 0) throw new System.ArgumentOutOfRangeException("key", "Key greater than or equal to last key.");

            var lower = 0;                      //post condition: keys[lower] <= key
            var upper = Count - 1;              //post condition: keys[upper] > key
            int retVal = 0;                     //post condition: (keys[retVal] <= key) && (kes[retVal+1] > key)

            int count = 1;
            while (upper > lower) {
                // For keys {0,10,20,30} and key 25: lower=0, upper=3, midpoint=1; 25 >= 10 but not
                // < 20, so lower=1; then midpoint=2 matches and 2 is returned.
                int midpoint = lower + (upper - lower) / 2;
                int compareMid = key.CompareTo(_keys[midpoint]);
                if ((compareMid >= 0) && (key.CompareTo(_keys[midpoint+1]) < 0)) {
                    retVal = midpoint;
                    break;
                }
                if (compareMid < 0) { 
                    upper = midpoint; 
                }
                else {
                    // lower moves to midpoint, not midpoint+1, keeping keys[lower] <= key true.
                    lower = midpoint;
                } 
                count++;
            }

            // Log the result
            var logger = LogManager.GetCurrentClassLogger();
            // Iterations are logged at Trace level, so nothing shows unless Trace is enabled.
            logger.Trace("Binary search iterations = {0}", count);
            
            return retVal;
        }
    }
}
