/*
 * Maps each key to a value collection supplied by the subclass through CreateValueCollection, and
 * keeps a running total of values over all keys. Each mutating method updates that total together
 * with the dictionary, so Count needs no walk over the collections, while the pair-collection view
 * reports one entry per key. A key's collection is created on its first Add and stays in place
 * when its values are removed.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evvovo.Cape.Common.Collections
{
  public abstract class BagBase<TKey, TValue> : IBag<TKey, TValue>
  {
    readonly IDictionary<TKey, ICollection<TValue>> valuesByKey;
    /// <summary>
    /// Sum of the sizes of all stored value collections; any path that changes a stored collection
    /// or the dictionary must adjust it.
    /// </summary>
    int totalCount;

    /// <summary>
    /// Called by GetValueList once for each new key; the kind of collection returned decides
    /// whether duplicate values are kept.
    /// </summary>
    protected abstract ICollection<TValue> CreateValueCollection();

    protected BagBase()
    {
      this.valuesByKey = new Dictionary<TKey, ICollection<TValue>>();
    }

    protected BagBase(int capacity)
    {
      this.valuesByKey = new Dictionary<TKey, ICollection<TValue>>(capacity);
    }

    protected BagBase(int capacity, IEqualityComparer<TKey> comparer)
    {
      this.valuesByKey = new Dictionary<TKey, ICollection<TValue>>(capacity, comparer);
    }

    protected BagBase(IEqualityComparer<TKey> comparer)
    {
      this.valuesByKey = new Dictionary<TKey, ICollection<TValue>>(comparer);
    }

    public void Add(TKey key, params TValue[] values)
    {
      // Returning early means a call with no values never creates an empty entry for the key,
      // unlike the enumerable overload.
      if ((values == null) || (values.Length == 0))
        return;
      Add(key, (IEnumerable<TValue>) values);
    }

    public virtual void Add(TKey key, IEnumerable<TValue> values)
    {
      #region Sanity Checks

      if (values == null)
        throw new ArgumentNullException("values");

      #endregion

      // Creates and registers the key's collection if it is absent, so even an empty sequence
      // leaves the key with an empty collection.
      ICollection<TValue> kvaluesByKey = GetValueList(key, true);
      int originalCount = kvaluesByKey.Count;
      foreach (TValue value in values)
        kvaluesByKey.Add(value);
      // Using the change in size rather than the number of items enumerated keeps the total right
      // when the collection drops duplicates: a set holding {a} given a and b grows from 1 to 2,
      // adding 1.
      this.totalCount += kvaluesByKey.Count - originalCount;
    }

    public IEnumerable<TValue> this[TKey key]
    {
      // A missing key makes the dictionary indexer throw KeyNotFoundException; TryGetValues
      // returns an empty sequence instead.
      get{ return this.valuesByKey[key]; }
    }

    public bool TryGetValues(TKey key, out IEnumerable<TValue> values)
    {
      ICollection<TValue> tvalues;
      if (this.valuesByKey.TryGetValue(key, out tvalues))
      {
        values = tvalues;
        return true;
      }
      else
      {
        values = Enumerable.Empty<TValue>();
        return false;
      }
    }

    public virtual bool Remove(TKey key)
    {
      ICollection<TValue> tvalues;
      if (!this.valuesByKey.TryGetValue(key, out tvalues))
        return false;
      this.totalCount -= tvalues.Count;
      return this.valuesByKey.Remove(key);
    }

    public virtual bool RemoveValue(TKey key, TValue value)
    {
      ICollection<TValue> kvaluesByKey = GetValueList(key, false);
      if (kvaluesByKey == null)
        return false;
      if (!kvaluesByKey.Remove(value))
        return false;
      this.totalCount--;
      return true;
    }

    public virtual bool RemoveValue(TValue value)
    {
      bool removed = false;
      // One matching value is removed from each key's collection, so the total drops once per key
      // that held it; emptied collections remain under their keys.
      foreach (ICollection<TValue> collection in this.valuesByKey.Values)
      {
        if (collection.Remove(value))
        {
          removed = true;
          this.totalCount--;
        }
      }
      return removed;
    }

    public bool ContainsKey(TKey key)
    {
      return this.valuesByKey.ContainsKey(key);
    }

    public IEnumerable<TKey> Keys
    {
      get{ return this.valuesByKey.Keys; }
    }

    void ICollection<KeyValuePair<TKey, ICollection<TValue>>>.Add(KeyValuePair<TKey, ICollection<TValue>> item)
    {
      // A duplicate key makes the dictionary throw before the total is touched.
      this.valuesByKey.Add(item);
      this.totalCount += item.Value.Count;
    }

    public virtual void Clear()
    {
      this.valuesByKey.Clear();
      this.totalCount = 0;
    }

    public bool Contains(KeyValuePair<TKey, ICollection<TValue>> item)
    {
      return this.valuesByKey.Contains(item);
    }

    public void CopyTo(KeyValuePair<TKey, ICollection<TValue>>[] array, int arrayIndex)
    {
      this.valuesByKey.CopyTo(array, arrayIndex);
    }

    public int Count
    {
      get{ return this.totalCount; }
    }

    /// <summary>
    /// As a collection of pairs the bag holds one pair per key, which CopyTo writes.
    /// </summary>
    int ICollection<KeyValuePair<TKey, ICollection<TValue>>>.Count
    {
      get{ return this.valuesByKey.Count; }
    }

    public bool IsReadOnly
    {
      get{ return false; }
    }

    bool ICollection<KeyValuePair<TKey, ICollection<TValue>>>.Remove(KeyValuePair<TKey, ICollection<TValue>> item)
    {
      // The dictionary removes the pair only when its stored collection equals item.Value under
      // the default comparer, so the subtracted size is that of the removed collection.
      if (!this.valuesByKey.Remove(item))
        return false;
      this.totalCount -= item.Value.Count;
      return true;
    }

    public IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator()
    {
      return this.valuesByKey.GetEnumerator();
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
      return GetEnumerator();
    }

    private ICollection<TValue> GetValueList(TKey key, bool create)
    {
      ICollection<TValue> values;
      if (!this.valuesByKey.TryGetValue(key, out values))
      {
        // A missing key yields null when create is false, which RemoveValue treats as nothing to
        // remove; Add passes true.
        if (!create)
          return null;
        values = CreateValueCollection();
        this.valuesByKey.Add(key, values);
      }
      return values;
    }

    IEnumerator<KeyValuePair<TKey, IReadOnlyCollection<TValue>>> IEnumerable<KeyValuePair<TKey, IReadOnlyCollection<TValue>>>.GetEnumerator()
    {
      // Each stored collection is wrapped in a ReadOnlyCollectionDecorator as enumeration
      // proceeds, so this view hands out wrappers rather than the stored collections.
      return this.valuesByKey.Select(item => new KeyValuePair<TKey, IReadOnlyCollection<TValue>>(item.Key, new Impl.ReadOnlyCollectionDecorator<TValue>(item.Value))).GetEnumerator();
    }
  }
}
