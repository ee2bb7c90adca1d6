/*
 * Keyed collection whose key for each item comes from a delegate given at construction, returned
 * through the GetKeyForItem override, so no subclass is needed for each kind of item.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public sealed class SimpleKeyedCollection<TKey, TItem> : KeyedCollectionEx<TKey, TItem>
    {
        readonly Func<TItem, TKey> keyProvider;

        public SimpleKeyedCollection(Func<TItem, TKey> keyProvider)
        {
            if (keyProvider == null)
            {
                throw new ArgumentNullException("keyProvider");
            }
            this.keyProvider = keyProvider;
        }

        public SimpleKeyedCollection(IEqualityComparer<TKey> comparer, int dictionaryCreationThreshold, Func<TItem, TKey> keyProvider)
            : base(comparer, dictionaryCreationThreshold)
        {
            // This constructor accepts a null keyProvider. The null only surfaces as a
            // NullReferenceException when GetKeyForItem first runs.
            this.keyProvider = keyProvider;
        }

        protected override TKey GetKeyForItem(TItem item)
        {
            return keyProvider(item);
        }
    }
}
