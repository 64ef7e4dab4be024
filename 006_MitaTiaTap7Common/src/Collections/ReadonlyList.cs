using System;
using System.Collections;
using System.Collections.Generic;

namespace MitaTia.Tap7.Common.Collections {
    //------------------------------------------------------------------------------------------/
    // Class:
    //		ReadonlyList<TBase,TDerived>
    //
    // Description:
    //		This class implements a read-only list wrapper for an existing list.
    //		The types are specified as the base type, followed by the derived type.
    //		Items in the wrapped list are of the derived type and are exposed as the base type.
    //		The derived class must be the base or a subclass of it.  The base may be abstract.
    //	
    //		For example,
    //			IList<string> your_list = new List<string> { "0", "1", "2", "3", "4" };
    //			IList<string> ro_your_list = new ReadonlyList<string, string>(your_list);
    //
    //		Or
    //			class your_base_class {...};
    //			class your_derived_class : your_base_class {...};
    //			IList<your_derived_class> your_list = new List<your_derived_class>();
    //			IList<your_base_class> ro_your_list = new ReadonlyList<your_base_class, your_derived_class>(your_list);
    // 
    //------------------------------------------------------------------------------------------/
    // Public Interfaces
    //	
    // Constructors:
    //	public ReadonlyList(IList<TDerived> baseList)
    //	
    //------------------------------------------------------------------------------------------/
    public class ReadonlyList<TBase, TDerived> : IList<TBase>
        where TBase : class
        where TDerived : class, TBase
    {
        /// <summary>
        /// Held by reference, not copied, so later changes to the wrapped list show through this
        /// view.
        /// </summary>
        private readonly IList<TDerived> _baseList;

        //-----------------------------------------------------------------------/
        // Constructors:
        //	
        //	
        //	public ReadonlyList(IList<TDerived> baseList)
        //-----------------------------------------------------------------------/
        public ReadonlyList(IList<TDerived> baseList) {
            // Rejected here so a null list fails at construction rather than on first use.
            if (baseList == null) { throw new ArgumentNullException(); }
            _baseList = baseList;
        }
        //-----------------------------------------------------------------------/
        // Public Functions:
        //	
        //	
        //	public IEnumerator<TBase> GetEnumerator()
        //	IEnumerator IEnumerable.GetEnumerator()
        //	void Add(TBase item)
        //	void Clear()
        //	bool Contains(TBase item)
        //	void CopyTo(TBase[] array,int arrayIndex)
        //	bool Remove(TBase item)
        //	int IndexOf(TBase item)
        //	void Insert(int index,TBase item)
        //	void RemoveAt(int index)
        //-----------------------------------------------------------------------/	
        public IEnumerator<TBase> GetEnumerator() {
            // Enumerates the live wrapped list, so changing that list mid-loop behaves as its own
            // enumerator does.
            return new ReadonlyListEnumerator(this);
        }
        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }
        public void Add(TBase item) {
            throw new InvalidOperationException("List is readonly");
        }
        public void Clear() {
            throw new InvalidOperationException("List is readonly");
        }
        /// <summary>
        /// An item that is not a TDerived can never be in the wrapped list, so it is reported
        /// absent without a lookup.
        /// </summary>
        public bool Contains(TBase item) {
            TDerived derivedItem = item as TDerived;
            return derivedItem != null && _baseList.Contains(derivedItem);
        }
        public void CopyTo(TBase[] array,int arrayIndex) {
            // Copies until either the array or the list runs out; a short array is filled silently
            // instead of throwing.
            for (int i = 0; ((arrayIndex < array.Length) && (i < _baseList.Count)); arrayIndex++, i++) {
                array[arrayIndex] = _baseList[i];
            }
        }
        public bool Remove(TBase item) {
            throw new InvalidOperationException("List is readonly");
        }
        /// <summary>
        /// A base item that is not a TDerived gives -1, matching the IList convention for not
        /// found.
        /// </summary>
        public int IndexOf(TBase item) {
            TDerived derivedItem = item as TDerived;
            return (derivedItem == null) ? -1 : _baseList.IndexOf(derivedItem);
        }
        public void Insert(int index,TBase item) {
            throw new InvalidOperationException("List is readonly");
        }
        public void RemoveAt(int index) {
            throw new InvalidOperationException("List is readonly");
        }
        //-----------------------------------------------------------------------/
        // Public Properties:
        //-----------------------------------------------------------------------/
        public int Count { get { return _baseList.Count; } }
        public bool IsReadOnly { get { return true; } }
        /// <summary>
        /// Reads widen TDerived to TBase; any write throws, as Add, Remove and Clear do.
        /// </summary>
        public TBase this[int index] { get { return _baseList[index]; } set { throw new InvalidOperationException("List is readonly"); } }

        //-----------------------------------------------------------------------/
        // Private Structures:
        //-----------------------------------------------------------------------/
        private class ReadonlyListEnumerator : IEnumerator<TBase> {
            /// <summary>
            /// Typed as TBase because IEnumerator&lt;T&gt; is covariant, so the TDerived enumerator
            /// is assigned directly.
            /// </summary>
            private readonly IEnumerator<TBase> _baseListEnumerator;
            public ReadonlyListEnumerator(ReadonlyList<TBase,TDerived> roList) {
                _baseListEnumerator = roList._baseList.GetEnumerator();
            }
            public void Dispose() {
                _baseListEnumerator.Dispose();
            }
            public bool MoveNext() {
                return _baseListEnumerator.MoveNext();
            }
            public void Reset() {
                _baseListEnumerator.Reset();
            }
            public TBase Current {
                get {
                    return _baseListEnumerator.Current;
                }
            }
            object IEnumerator.Current {
                get {
                    return Current;
                }
            }
        }
    }
}
