/*
 * Read-only bag holding one key and its values, built on ReadOnlyBagBase, so each mutation throws
 * and Count is always 1. The params array given to the constructor is stored directly as the value
 * collection, and both lookups return that array. Keys are compared through ObjectUtils.Equals.
 */
using System.Collections.Generic;
using System.Linq;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.Collections
{
    public class SingletonBag<TKey, TValue> : ReadOnlyBagBase<TKey, TValue>
    {
        private readonly KeyValuePair<TKey, ICollection<TValue>> item;

        public SingletonBag(TKey key, params TValue[] values)
        {
            this.item = new KeyValuePair<TKey, ICollection<TValue>>(key, values);
        }

        public override IEnumerable<TValue> this[TKey key]
        {
            get
            {
                if (!ContainsKey(key))
                {
                    throw new KeyNotFoundException("Key does not match singleton key.");
                }
                return item.Value;
            }
        }

        /// <summary>
        /// On a mismatch, values is an empty sequence rather than null, so callers can enumerate it
        /// without checking the result first.
        /// </summary>
        public override bool TryGetValues(TKey key, out IEnumerable<TValue> values)
        {
            if (!ContainsKey(key))
            {
                values = Enumerable.Empty<TValue>();
                return false;
            }
            values = item.Value;
            return true;
        }

        public override bool ContainsKey(TKey key)
        {
            return ObjectUtils.Equals<TKey>(item.Key, key);
        }

        /// <summary>
        /// Keys yields the single key, and enumeration yields the one stored pair.
        /// </summary>
        public override IEnumerable<TKey> Keys { get { return EnumerableUtils.AsEnumerable<TKey>(item.Key); } }
        public override int Count { get { return 1; } }
        public override IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator()
        {
            return new SingletonEnumerator<KeyValuePair<TKey, ICollection<TValue>>>(item);
        }
    }
}
