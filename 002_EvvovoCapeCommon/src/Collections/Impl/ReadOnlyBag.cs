/*
 * Wraps a bag and forwards each read to it without copying, so later changes to the wrapped bag
 * show through. Enumeration differs: each key's values are copied into a new list, so nothing done
 * to the yielded pairs reaches the inner bag.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only view of a bag.
    /// </summary>
    public sealed class ReadOnlyBag<TKey, TValue> : ReadOnlyBagBase<TKey, TValue>
    {
        private readonly IBag<TKey, TValue> inner;

        public ReadOnlyBag(IBag<TKey, TValue> inner)
        {
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }
            this.inner = inner;
        }

        public override IEnumerable<TValue> this[TKey key] { get { return inner[key]; } }
        public override bool TryGetValues(TKey key, out IEnumerable<TValue> values) { return inner.TryGetValues(key, out values); }
        public override bool ContainsKey(TKey key) { return inner.ContainsKey(key); }
        public override IEnumerable<TKey> Keys { get { return inner.Keys; } }
        public override int Count { get { return inner.Count; } }

        public override IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator()
        {
            // The value collections go out read-only as well.
            foreach (var item in inner)
            {
                // The copy is taken per item as enumeration proceeds, so each pair holds the
                // values as they stood when it was yielded, at a cost linear in that key's value
                // count.
                yield return new KeyValuePair<TKey, ICollection<TValue>>(item.Key, new ReadOnlyList<TValue>(new List<TValue>(item.Value)));
            }
        }
    }
}
