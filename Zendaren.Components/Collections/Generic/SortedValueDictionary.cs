/*
 * Keeps entries in a plain Dictionary and sorts them by value with the default comparer each time
 * they are enumerated, so a type without an ordering fails only on enumeration, and entries with
 * equal values have no set order.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Zendaren.Components.Collections.Generic {
    /// <summary>A dictionary whose entries are enumerated in the order of their values.</summary>
    public class SortedValueDictionary<TKey, TValue> : IEnumerable<KeyValuePair<TKey, TValue>> {
        private readonly Dictionary<TKey, TValue> items = new Dictionary<TKey, TValue>();

        /// <summary>
        /// Duplicate keys throw, as Dictionary.Add does; there is no remove or lookup, so entries
        /// only grow.
        /// </summary>
        public void Add(TKey key, TValue value) {
            items.Add(key, value);
        }

        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() {
            return items.OrderBy(item => item.Value, Comparer<TValue>.Default).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator() {
            return GetEnumerator();
        }
    }
}
