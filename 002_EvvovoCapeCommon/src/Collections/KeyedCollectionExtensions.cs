/*
 * Adds each item of a sequence to a keyed collection in order through its Add method, after
 * checking both arguments for null; an item whose key is already present makes Add throw, leaving
 * earlier items added.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Evvovo.Cape.Common.Collections
{
  public static class KeyedCollectionExtensions
  {
    /// <summary>
    /// Appends the sequence items onto the collection.
    /// </summary>
    public static void AddRange<TKey, TItem>(
      this KeyedCollection<TKey, TItem> collection,
      IEnumerable<TItem> items)
    {
      #region Sanity checks

      if (collection == null)
        throw new ArgumentNullException("collection");

      if (items == null)
        throw new ArgumentNullException("items");

      #endregion
      
      foreach (var item in items)
        collection.Add(item);
    }
  }
}
