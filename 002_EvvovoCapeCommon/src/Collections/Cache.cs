/*
 * Computes values lazily from a key through a caller-supplied factory and keeps them in a
 * dictionary, so later lookups for the same key reuse the stored value. The public constructors
 * both use a WeakValueDictionary as the store. Lookups go through GetValue, while Remove and Clear
 * act on the store directly.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public class Cache<TKey, TValue> where TValue : class
    {
        private readonly IDictionary<TKey, TValue> entries;
        private readonly Func<TKey, TValue> valueFactory;

        public Cache(Func<TKey, TValue> valueFactory)
            : this(valueFactory, new WeakValueDictionary<TKey, TValue>()) {}

        public Cache(Func<TKey, TValue> valueFactory, int capacity)
            : this(valueFactory, new WeakValueDictionary<TKey, TValue>(capacity)) {}

        private Cache(Func<TKey, TValue> valueFactory, IDictionary<TKey, TValue> entries)
        {
            if (valueFactory == null)
            {
                throw new ArgumentNullException("valueFactory");
            }

            this.entries = entries;
            this.valueFactory = valueFactory;
        }

        public TValue this[TKey key] { get { return GetValue(key); } }

        /// <summary>
        /// The store is first read without a lock. Only on a miss is the store locked and read
        /// again, so threads that miss together run the factory once and the later ones return the
        /// value the first one added. If the factory throws, nothing is added and the exception
        /// leaves the lock.
        /// </summary>
        public virtual TValue GetValue(TKey key)
        {
            // For value-type keys this test is never true, so only reference or nullable keys can
            // throw here.
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            TValue value;
            if (!entries.TryGetValue(key, out value))
            {
                lock (entries)
                {
                    if (!entries.TryGetValue(key, out value))
                    {
                        value = valueFactory(key);
                        entries.Add(key, value);
                    }
                }
            }
            return value;
        }

        public virtual void Clear()
        {
            entries.Clear();
        }

        public virtual bool Remove(TKey key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }
            return entries.Remove(key);
        }
    }
}
