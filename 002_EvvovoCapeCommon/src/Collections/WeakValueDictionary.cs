using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    /// A dictionary that holds its values weakly: a value that has been collected counts as missing.
    /// </summary>
    public class WeakValueDictionary<TKey, TValue> : IDictionary<TKey, TValue> where TValue : class
    {
        private readonly Dictionary<TKey, WeakReference<TValue>> entries;

        public WeakValueDictionary()
        {
            entries = new Dictionary<TKey, WeakReference<TValue>>();
        }

        public WeakValueDictionary(int capacity)
        {
            entries = new Dictionary<TKey, WeakReference<TValue>>(capacity);
        }

        /// <summary>
        /// Gives null for a key that is missing or whose value has been collected.
        /// </summary>
        public TValue this[TKey key]
        {
            get
            {
                TValue value;
                TryGetValue(key, out value);
                return value;
            }
            set { entries[key] = new WeakReference<TValue>(value); }
        }

        /// <summary>
        /// Adds a value; a key whose value has been collected is taken over.
        /// </summary>
        public virtual void Add(TKey key, TValue value)
        {
            TValue existing;
            if (TryGetValue(key, out existing))
            {
                throw new ArgumentException("An item with the same key has already been added.", "key");
            }
            entries[key] = new WeakReference<TValue>(value);
        }

        public virtual bool Remove(TKey key)
        {
            return entries.Remove(key);
        }

        public bool TryGetValue(TKey key, out TValue value)
        {
            WeakReference<TValue> reference;
            if (entries.TryGetValue(key, out reference) && reference.TryGetTarget(out value))
            {
                return true;
            }
            value = null;
            return false;
        }

        public bool ContainsKey(TKey key)
        {
            TValue value;
            return TryGetValue(key, out value);
        }

        /// <summary>
        /// The number of entries, including those whose value has been collected.
        /// </summary>
        public int Count { get { return entries.Count; } }

        /// <summary>
        /// The number of entries whose value is still alive.
        /// </summary>
        public int CountValid { get { return EnumerateValues().Count(); } }

        /// <summary>
        /// Enumerates the values that are still alive.
        /// </summary>
        public IEnumerable<TValue> EnumerateValues()
        {
            return this.Select(item => item.Value);
        }

        public virtual void Clear()
        {
            entries.Clear();
        }

        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            foreach (var entry in entries.ToList())
            {
                TValue value;
                if (entry.Value.TryGetTarget(out value))
                {
                    yield return new KeyValuePair<TKey, TValue>(entry.Key, value);
                }
            }
        }

        public ICollection<TKey> Keys { get { return this.Select(item => item.Key).ToList(); } }

        public ICollection<TValue> Values { get { return EnumerateValues().ToList(); } }

        public bool IsReadOnly { get { return false; } }

        void ICollection<KeyValuePair<TKey, TValue>>.Add(KeyValuePair<TKey, TValue> item)
        {
            Add(item.Key, item.Value);
        }

        bool ICollection<KeyValuePair<TKey, TValue>>.Contains(KeyValuePair<TKey, TValue> item)
        {
            TValue value;
            return TryGetValue(item.Key, out value) && Equals(value, item.Value);
        }

        void ICollection<KeyValuePair<TKey, TValue>>.CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
        {
            this.ToList().CopyTo(array, arrayIndex);
        }

        bool ICollection<KeyValuePair<TKey, TValue>>.Remove(KeyValuePair<TKey, TValue> item)
        {
            return ((ICollection<KeyValuePair<TKey, TValue>>)this).Contains(item) && Remove(item.Key);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
