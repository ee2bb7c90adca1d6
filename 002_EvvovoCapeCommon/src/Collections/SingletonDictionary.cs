/*
 * Read-only dictionary of exactly one key/value pair, built on ReadOnlyDictionaryBase. Keys and
 * Values each build a new SingletonList on every call, and enumeration yields the stored pair
 * once. Key matches use object.Equals, so a null key matches a stored null key, and value-type
 * keys are boxed for the comparison.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public class SingletonDictionary<TKey, TValue> : ReadOnlyDictionaryBase<TKey, TValue>
    {
        private readonly KeyValuePair<TKey, TValue> item;

        public SingletonDictionary(TKey key, TValue value)
            : this(new KeyValuePair<TKey, TValue>(key, value))
        {
        }

        public SingletonDictionary(KeyValuePair<TKey, TValue> item)
        {
            this.item = item;
        }

        /// <summary>
        /// Unlike TryGetValue, the indexer throws KeyNotFoundException when the key differs.
        /// </summary>
        public override TValue this[TKey key]
        {
            get
            {
                if (!object.Equals(item.Key, key))
                {
                    throw new KeyNotFoundException("Key does not match singleton key.");
                }
                return item.Value;
            }
        }

        public override int Count { get { return 1; } }

        public override ICollection<TKey> Keys { get { return new SingletonList<TKey>(item.Key); } }

        public override ICollection<TValue> Values { get { return new SingletonList<TValue>(item.Value); } }

        /// <summary>
        /// The parameter hides the field, hence this.item. Whole pairs are compared, so the key and
        /// the value must both be equal.
        /// </summary>
        public override bool Contains(KeyValuePair<TKey, TValue> item)
        {
            return object.Equals(item, this.item);
        }

        public override bool ContainsKey(TKey key)
        {
            return object.Equals(key, item.Key);
        }

        /// <summary>
        /// One free slot is enough. For example, an array of length 4 accepts arrayIndex 0 to 3,
        /// while 4 throws.
        /// </summary>
        public override void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
        {
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            if (arrayIndex < 0)
            {
                throw new ArgumentOutOfRangeException("arrayIndex", "Invalid array index.");
            }

            if (array.Length <= arrayIndex)
            {
                throw new ArgumentException("No room in array.", "array");
            }

            array[arrayIndex] = item;
        }

        public override IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            return new SingletonEnumerator<KeyValuePair<TKey, TValue>>(item);
        }

        /// <summary>
        /// On a miss, value is default(TValue), which is null for reference types.
        /// </summary>
        public override bool TryGetValue(TKey key, out TValue value)
        {
            if (object.Equals(item.Key, key))
            {
                value = item.Value;
                return true;
            }
            else
            {
                value = default(TValue);
                return false;
            }
        }
    }
}
