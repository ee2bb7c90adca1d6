using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    ///     Encapsulates <see cref="KeyedCollection{TKey,TItem}" />,
    ///     adding additional functionality that is unambiguous in read-only collections.
    /// </summary>
    public abstract class KeyedCollectionEx<TKey, TItem> : KeyedCollection<TKey, TItem>
    {
        protected KeyedCollectionEx()
        {
        }

        protected KeyedCollectionEx(IEqualityComparer<TKey> comparer) : base(comparer)
        {
        }

        protected KeyedCollectionEx(IEqualityComparer<TKey> comparer, int dictionaryCreationThreshold)
            : base(comparer, dictionaryCreationThreshold)
        {
        }

        /// <summary>
        ///     Gets an enumerable collection containing the keys of the <see cref="KeyedCollectionEx{TKey,TItem}" />.
        /// </summary>
        public IEnumerable<TKey> Keys
        {
            get
            {
                // Dictionary is null until the item count passes the creation threshold. Until
                // then, keys are computed lazily from the items in order.
                if (Dictionary != null)
                    return Dictionary.Keys;

                return this.Select(item => GetKeyForItem(item));
            }
        }

        /// <summary>
        ///     Attempts to the get the value corresponding to the specified key.
        /// </summary>
        public bool TryGetValue(TKey key, out TItem value)
        {
            // A null key cannot be looked up in the dictionary, so it takes the linear scan.
            if (key != null && Dictionary != null)
                return Dictionary.TryGetValue(key, out value);

            // Resort to a slower approach emulating the dictionary
            foreach (var item in this)
            {
                if (Comparer.Equals(GetKeyForItem(item), key))
                {
                    value = item;
                    return true;
                }
            }
            value = default(TItem);
            return false;
        }

        /// <summary>
        ///     Gets the value whose key is equal to the specified key,
        ///     if one exists, otherwise returns the default value.
        /// </summary>
        public TItem GetOrDefault(TKey key)
        {
            TItem item;
            if (!TryGetValue(key, out item))
                item = default(TItem);
            return item;
        }

        /// <summary>
        ///     Gets the value whose key is equal to the specified key,
        ///     if one exists, otherwise returns the specified default value.
        /// </summary>
        public TItem GetOrDefault(TKey key, TItem defaultValue)
        {
            TItem item;
            if (!TryGetValue(key, out item))
                item = defaultValue;
            return item;
        }

        /// <summary>
        ///     Determines the index of the specified key.
        /// </summary>
        public int IndexOf(TKey key)
        {
            if (Dictionary != null)
            {
                TItem item;
                if (TryGetValue(key, out item))
                    return IndexOf(item);
                return -1;
            }

            // Resort to a slower approach emulating the dictionary
            int result = this.Items.TakeWhile(item => !Comparer.Equals(GetKeyForItem(item), key)).Count();
            if (result >= Count)
                result = -1;
            return result;
        }

        /// <summary>
        ///     Replaces the specified item with it an equivalent new item.
        /// </summary>
        /// <remarks>If the item does not exist the item will be added</remarks>
        public void Put(TItem item)
        {
            // The lock only serialises against other code that locks on this collection. Add
            // appends, so a replaced item moves to the last position.
            lock (this)
            {
                // Removing first keeps Add from throwing on a duplicate key. An absent key just
                // makes Remove return false.
                Remove(GetKeyForItem(item));
                Add(item);
            }
        }
    }
}
