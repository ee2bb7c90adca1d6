using System;
using System.Collections.Generic;
using Evvovo.Cape.Common.Collections;
using Evvovo.Cape.Common.Collections.Impl;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.Collections
{
  /// <summary>
  /// Factories for empty collections and read-only wrappers, plus dictionary comparison.
  /// </summary>
  public static class CollectionUtils
  {
    /// <summary>
    /// Source of the empty instances returned by the Get methods below.
    /// </summary>
    static readonly InstanceCache emptyInstances = new InstanceCache();

    /// <summary>
    /// Returns an empty <see cref="IOrderedDictionary{TKey,TValue}"/>.
    /// </summary>
    public static IOrderedDictionary<TKey, TValue> GetEmptyDictionary<TKey, TValue>()
    {
      return emptyInstances.GetInstance<EmptyDictionary<TKey, TValue>>();
    }

    /// <summary>
    /// Returns an empty <see cref="System.Collections.Generic.IList{T}"/>.
    /// </summary>
    public static IList<T> GetEmptyList<T>()
    {
      return emptyInstances.GetInstance<EmptyList<T>>();
    }

    /// <summary>
    /// Returns an empty <see cref="ISet{T}"/>.
    /// </summary>
    public static ISet<T> GetEmptySet<T>()
    {
      return emptyInstances.GetInstance<EmptySet<T>>();
    }

    /// <summary>
    /// Returns an empty <see cref="IEnumerator{T}"/>.
    /// </summary>
    public static IEnumerator<T> GetEmptyEnumerator<T>()
    {
      // This comes from the type's default value, not from the instance cache.
      return default(EmptyEnumerator<T>);
    }

    /// <summary>
    /// Returns an empty <see cref="IBag{TKey,TValue}"/>.
    /// </summary>
    public static IBag<TKey, TValue> GetEmptyBag<TKey, TValue>()
    {
      return emptyInstances.GetInstance<EmptyBag<TKey, TValue>>();
    }

    /// <summary>
    /// Returns an empty <see cref="IReadOnlyDictionary{TKey,TValue}"/>.
    /// </summary>
    public static IReadOnlyDictionary<TKey, TValue> GetEmptyReadOnlyDictionary<TKey, TValue>()
    {
      // The same EmptyDictionary type backs both the ordered and the read-only empty dictionary.
      return emptyInstances.GetInstance<EmptyDictionary<TKey, TValue>>();
    }

    /// <summary>
    /// Returns an empty <see cref="IReadOnlyList{T}"/>.
    /// </summary>
    public static IReadOnlyList<T> GetEmptyReadOnlyList<T>()
    {
      // The same EmptyList type backs both IList and IReadOnlyList.
      return emptyInstances.GetInstance<EmptyList<T>>();
    }

    /// <summary>
    /// Returns an empty <see cref="IReadOnlyBag{TKey,TValue}"/>.
    /// </summary>
    public static IReadOnlyBag<TKey, TValue> GetEmptyReadOnlyBag<TKey, TValue>()
    {
      // The same EmptyBag type backs both IBag and IReadOnlyBag.
      return emptyInstances.GetInstance<EmptyBag<TKey, TValue>>();
    }

    /// <summary>
    /// Returns a read-only view of the inner set.
    /// </summary>
    public static ISet<T> ToReadOnly<T>(ISet<T> inner)
    {
      return new ReadOnlySet<T>(inner);
    }

    /// <summary>
    /// Returns a read-only view of the inner list.
    /// </summary>
    public static IList<T> ToReadOnly<T>(IList<T> inner)
    {
      return new ReadOnlyList<T>(inner);
    }

    /// <summary>
    /// Returns a read-only view of the inner dictionary.
    /// </summary>
    public static IDictionary<TKey, TValue> ToReadOnly<TKey, TValue>(IDictionary<TKey, TValue> inner)
    {
      return new ReadOnlyDictionary<TKey, TValue>(inner);
    }

    /// <summary>
    /// Returns a read-only view of the inner bag.
    /// </summary>
    public static IBag<TKey, TValue> ToReadOnly<TKey, TValue>(IBag<TKey, TValue> inner)
    {
      return new ReadOnlyBag<TKey, TValue>(inner);
    }

    /// <summary>
    /// Determines whether every element in <paramref name="first"/> has a corresponding equal element in <paramref name="second"/>.
    /// </summary>
    public static bool Equals<TKey, TValue>(IDictionary<TKey, TValue> first, IDictionary<TKey, TValue> second)
    {
      // Checking Count first makes a one-way key check enough. Keys are unique, so equal counts
      // with every key of first in second means the key sets match. Keys are looked up through
      // second's comparer and values are compared with Object.Equals.
      if (first.Count != second.Count)
        return false;
      foreach (var item in first)
      {
        TValue otherValue;
        if (!second.TryGetValue(item.Key, out otherValue))
          return false;
        if (!Object.Equals(item.Value, otherValue))
          return false;
      }
      return true;
    }
  }
}
