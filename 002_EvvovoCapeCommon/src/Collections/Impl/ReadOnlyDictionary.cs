/*
 * Wraps a dictionary and forwards every read to it, while the mutators inherited from
 * ReadOnlyDictionaryBase throw. Lookups, Count and enumeration are live, but Keys and Values are
 * snapshots copied on each call.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only view of a dictionary.
    /// </summary>
    public sealed class ReadOnlyDictionary<TKey, TValue> : ReadOnlyDictionaryBase<TKey, TValue>
    {
        private readonly IDictionary<TKey, TValue> inner;

        public ReadOnlyDictionary(IDictionary<TKey, TValue> inner)
        {
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }
            this.inner = inner;
        }

        public override TValue this[TKey key] { get { return inner[key]; } }
        public override int Count { get { return inner.Count; } }
        /// <summary>
        /// Because of the copy, a Keys collection already handed out does not follow later changes
        /// to the inner dictionary, and each call costs time linear in the entry count.
        /// </summary>
        public override ICollection<TKey> Keys { get { return new ReadOnlyList<TKey>(new List<TKey>(inner.Keys)); } }
        public override ICollection<TValue> Values { get { return new ReadOnlyList<TValue>(new List<TValue>(inner.Values)); } }
        public override bool Contains(KeyValuePair<TKey, TValue> item) { return inner.Contains(item); }
        public override bool ContainsKey(TKey key) { return inner.ContainsKey(key); }
        public override void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex) { inner.CopyTo(array, arrayIndex); }
        public override IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator() { return inner.GetEnumerator(); }
        public override bool TryGetValue(TKey key, out TValue value) { return inner.TryGetValue(key, out value); }
    }
}
