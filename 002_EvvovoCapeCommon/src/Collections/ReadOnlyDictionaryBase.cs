/*
 * Supplies both IDictionary and IReadOnlyDictionary from one set of abstract reads that subclasses
 * implement. This class bridges the interface members whose shapes differ and answers every write
 * with an exception, so a subclass never has to write a mutator.
 */
using System.Collections;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    /// Base for dictionaries that can be read but never changed. Subclasses implement only the
    /// reads, and every mutator throws NotSupportedException.
    /// </summary>
    public abstract class ReadOnlyDictionaryBase<TKey, TValue> : IDictionary<TKey, TValue>, IReadOnlyDictionary<TKey, TValue>
    {
        public abstract TValue this[TKey key] { get; }
        public abstract int Count { get; }
        public abstract ICollection<TKey> Keys { get; }
        public abstract ICollection<TValue> Values { get; }
        public abstract bool Contains(KeyValuePair<TKey, TValue> item);
        public abstract bool ContainsKey(TKey key);
        public abstract void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex);
        public abstract IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator();
        public abstract bool TryGetValue(TKey key, out TValue value);

        /// <summary>
        /// IDictionary demands a settable indexer while the public one is get-only; this explicit
        /// member routes get to the abstract indexer and throws on set, so assignment through an
        /// IDictionary reference fails at run time.
        /// </summary>
        TValue IDictionary<TKey, TValue>.this[TKey key]
        {
            get { return this[key]; }
            set { throw new System.NotSupportedException("Cannot modify this dictionary."); }
        }

        /// <summary>
        /// IReadOnlyDictionary wants IEnumerable keys and values; the ICollection from the abstract
        /// properties fits, so these just forward.
        /// </summary>
        IEnumerable<TKey> IReadOnlyDictionary<TKey, TValue>.Keys { get { return Keys; } }

        IEnumerable<TValue> IReadOnlyDictionary<TKey, TValue>.Values { get { return Values; } }

        public bool IsReadOnly { get { return true; } }

        public void Add(TKey key, TValue value)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void Add(KeyValuePair<TKey, TValue> item)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void Clear()
        {
            throw new System.NotSupportedException("Cannot modify this dictionary.");
        }

        public bool Remove(TKey key)
        {
            throw new System.NotSupportedException("Cannot modify this dictionary.");
        }

        public bool Remove(KeyValuePair<TKey, TValue> item)
        {
            throw new System.NotSupportedException("Cannot modify this dictionary.");
        }

        /// <summary>
        /// The non-generic enumerator is the generic one, so both walk the entries in the same
        /// order.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
