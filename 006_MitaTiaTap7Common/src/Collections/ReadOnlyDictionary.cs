using System.Collections.Generic;

namespace MitaTia.Tap7.Common.Collections {
    /// <summary>
    /// Read-only view of a dictionary; the framework's ReadOnlyDictionary under this namespace.
    /// </summary>
    public class ReadOnlyDictionary<TKey, TValue> : System.Collections.ObjectModel.ReadOnlyDictionary<TKey, TValue> {
        public ReadOnlyDictionary(IDictionary<TKey, TValue> dictionary) : base(dictionary) {
        }
    }
}
