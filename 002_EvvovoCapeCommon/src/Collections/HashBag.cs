/*
 * Bag whose per-key value collections are hash sets, so a value added twice under one key is
 * stored once and the base total counts it once; the value comparer, when given, decides that
 * equality, otherwise the default comparer does.
 */
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
  public class HashBag<TKey, TValue> : BagBase<TKey, TValue>
  {
    readonly IEqualityComparer<TValue> valueComparer;

    protected sealed override ICollection<TValue> CreateValueCollection()
    {
      if (valueComparer == null)
        return new HashSet<TValue>();
      return new HashSet<TValue>(valueComparer);
    }

    public HashBag()
    {
    }

    public HashBag(int capacity) : base(capacity)
    {
    }

    public HashBag(int capacity, IEqualityComparer<TKey> comparer) : base(capacity, comparer)
    {
    }

    public HashBag(int capacity, IEqualityComparer<TKey> comparer, IEqualityComparer<TValue> valueComparer) : base(capacity, comparer)
    {
      this.valueComparer = valueComparer;
    }
  }
}
