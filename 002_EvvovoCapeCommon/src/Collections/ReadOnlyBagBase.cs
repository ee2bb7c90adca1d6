/*
 * Base for bags, which map keys to groups of values, that cannot be changed: every Add, Remove,
 * RemoveValue and Clear throws NotSupportedException, and IsReadOnly is always true. Subclasses
 * supply lookup, Keys, Count and one enumerator of key/collection pairs. CopyTo, Contains, the
 * non-generic enumerator and the read-only-collection enumerator are all built on those members,
 * so a subclass only has to answer reads.
 */
using System.Collections.Generic;

using Evvovo.Cape.Common.Collections.Impl;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.Collections
{
    public abstract class ReadOnlyBagBase<TKey, TValue> : IBag<TKey, TValue>,
        IReadOnlyBag<TKey, TValue>
    {

        public abstract IEnumerable<TValue> this[TKey key] { get; }

        public abstract bool TryGetValues(TKey key, out IEnumerable<TValue> values);
        public abstract bool ContainsKey(TKey key);

        public void Add(TKey key, params TValue[] values)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void Add(TKey key, IEnumerable<TValue> values)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public bool Remove(TKey key)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        public bool RemoveValue(TKey key, TValue value)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        public bool RemoveValue(TValue value)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        public abstract IEnumerable<TKey> Keys { get; }
        public abstract int Count { get; }

        public void Add(KeyValuePair<TKey, ICollection<TValue>> item)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void Clear()
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        /// <summary>
        /// Matches on the key alone, so a pair whose key is present counts as contained whatever
        /// its value collection holds. It is virtual, so a subclass can also compare values.
        /// </summary>
        public virtual bool Contains(KeyValuePair<TKey, ICollection<TValue>> item)
        {
            return ContainsKey(item.Key);
        }

        /// <summary>
        /// Throws before writing anything when the array is null, the index is negative, or fewer
        /// than Count slots remain. For example, length 5 with arrayIndex 3 leaves 2 slots: Count 2
        /// passes and Count 3 throws. Pairs are then written in enumeration order.
        /// </summary>
        public void CopyTo(KeyValuePair<TKey, ICollection<TValue>>[] array, int arrayIndex)
        {
            if (array == null)
            {
                throw new System.ArgumentNullException("array");
            }

            if (arrayIndex < 0)
            {
                throw new System.ArgumentOutOfRangeException("arrayIndex", "Invalid array index.");
            }

            if (array.Length - arrayIndex < Count)
            {
                throw new System.ArgumentException("No room in array.", "array");
            }

            foreach (KeyValuePair<TKey, ICollection<TValue>> entry in this)
            {
                array[arrayIndex++] = entry;
            }
        }

        public bool IsReadOnly
        {
            get { return true; }
        }

        public abstract IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator();

        public bool Remove(KeyValuePair<TKey, ICollection<TValue>> item)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Serves the IReadOnlyBag view from the same GetEnumerator, wrapping each value collection
        /// in a ReadOnlyCollectionDecorator so read-only callers get an IReadOnlyCollection rather
        /// than the ICollection itself.
        /// </summary>
        IEnumerator<KeyValuePair<TKey, IReadOnlyCollection<TValue>>>
            IEnumerable<KeyValuePair<TKey, IReadOnlyCollection<TValue>>>.GetEnumerator()
        {
            return GetEnumerator().Select(item => 
                new KeyValuePair<TKey, IReadOnlyCollection<TValue>>(
                    item.Key,
                    new ReadOnlyCollectionDecorator<TValue>(item.Value)));
        }
    }
}
