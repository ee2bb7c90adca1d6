/*
 * Stands for a dictionary with no entries: every lookup misses, Count and the key and value
 * collections are empty, and enumeration yields nothing. It also serves as an IOrderedDictionary,
 * since an empty sequence keeps any order.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only dictionary without entries.
    /// </summary>
    public sealed class EmptyDictionary<TKey, TValue> : ReadOnlyDictionaryBase<TKey, TValue>, IOrderedDictionary<TKey, TValue>
    {
        public override TValue this[TKey key]
        {
            get { throw new KeyNotFoundException("The dictionary is empty."); }
        }

        public override int Count { get { return 0; } }

        public override ICollection<TKey> Keys { get { return CollectionUtils.GetEmptyList<TKey>(); } }

        public override ICollection<TValue> Values { get { return CollectionUtils.GetEmptyList<TValue>(); } }

        public override bool Contains(KeyValuePair<TKey, TValue> item)
        {
            return false;
        }

        public override bool ContainsKey(TKey key)
        {
            return false;
        }

        public override void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
        {
            // Nothing is copied, yet a null array is still rejected; arrayIndex is never checked,
            // so any value passes.
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }
        }

        public override IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            return default(EmptyEnumerator<KeyValuePair<TKey, TValue>>);
        }

        public override bool TryGetValue(TKey key, out TValue value)
        {
            // The out value is default(TValue), null for reference types and zero for numbers,
            // alongside false.
            value = default(TValue);
            return false;
        }
    }
}
