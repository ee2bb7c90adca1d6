using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Evvovo.Cape.Common.Collections
{
  /// <summary>
  /// LINQ-based sequence helpers. The sorting and concatenation helpers are deferred and do no work
  /// until the result is enumerated.
  /// </summary>
  public static class EnumerableExtensions
  {
    /// <summary>
    /// Sorts the elements of a sequence in ascending order without modifying the original sequence.
    /// </summary>
    public static IEnumerable<T> Sort<T>(this IEnumerable<T> enumerable)
    {
      // Uses Comparer<T>.Default. OrderBy is stable, so equal elements keep their input order.
      return enumerable.OrderBy(item => item);
    }

    /// <summary>
    /// Sorts the elements of a sequence in descending order without modifying the original sequence.
    /// </summary>
    public static IEnumerable<T> SortDescending<T>(this IEnumerable<T> enumerable)
    {
      return enumerable.OrderByDescending(item => item);
    }

    /// <summary>
    /// Sorts the elements of a sequence in ascending order without modifying the original sequence.
    /// </summary>
    public static IEnumerable<T> Sort<T>(this IEnumerable<T> enumerable, IComparer<T> comparer)
    {
      return enumerable.OrderBy(item => item, comparer);
    }

    /// <summary>
    /// Sorts the elements of a sequence in descending order without modifying the original sequence.
    /// </summary>
    public static IEnumerable<T> SortDescending<T>(this IEnumerable<T> enumerable, IComparer<T> comparer)
    {
      return enumerable.OrderByDescending(item => item, comparer);
    }

    /// <summary>
    /// Appends items to the end of an enumerable.
    /// </summary>
    public static IEnumerable<T> Concat<T>(this IEnumerable<T> enumerable, params T[] values)
    {
      // With nothing to append, the input itself is returned without a wrapper.
      if ((values == null) || (values.Length == 0))
        return enumerable;
      return Enumerable.Concat(enumerable, (IEnumerable<T>)values);
    }

    /// <summary>
    /// Appends an enumerable to the end of an enumerable.
    /// </summary>
    public static IEnumerable<T> Concat<T>(this IEnumerable<T> enumerable, params IEnumerable<T>[] lists)
    {
      // A null array returns the input. A null element inside the array makes Enumerable.Concat
      // throw ArgumentNullException.
      if (lists == null)
        return enumerable;
      foreach (var list in lists)
        enumerable = Enumerable.Concat(enumerable, list);
      return enumerable;
    }

    /// <summary>
    /// Invoke the specified <paramref name="action"/> for each element of the <paramref name="enumerable"/>.
    /// </summary>
    public static void ForEach<T>(this IEnumerable<T> enumerable, Action<T> action)
    {
      #region Sanity checks

      if (enumerable == null)
        throw new ArgumentNullException( "enumerable" );

      if (action == null)
        throw new ArgumentNullException( "action" );

      #endregion

      foreach (T item in enumerable)
      {
        action( item );
      }
    }

    /// <summary>
    /// Determines whether an enumerable is empty.
    /// </summary>
    public static bool IsEmpty<T>(this IEnumerable<T> enumerable)
    {
      if (enumerable == null)
        throw new ArgumentNullException( "enumerable" );

      // An ICollection<T> answers from Count without enumerating. Anything else is enumerated by
      // Any, which reads at most one element.
      var concrete = enumerable as ICollection<T> ;
      if (concrete != null)
      {
        return (concrete.Count == 0);
      }
      else
      {
        return !enumerable.Any();
      }
    }

    /// <summary>
    /// Disposes all elements of the <paramref name="enumerable"/>.
    /// </summary>
    public static void DisposeAll<T>(this IEnumerable<T> enumerable) where T : IDisposable
    {
      // Stops at the first Dispose that throws, and the remaining elements are left undisposed.
      enumerable.ForEach(item => item.Dispose());
    }

    /// <summary>
    /// Converts a sequence to a <see cref="HashSet{T}"/>.
    /// </summary>
    public static HashSet<T> ToHashSet<T>(this IEnumerable<T> enumerable, IEqualityComparer<T> comparer = null)
    {
      // A null comparer means the default equality comparer.
      return (comparer == null) ? new HashSet<T>( enumerable ) : new HashSet<T>( enumerable, comparer );
    }

    /// <summary>
    /// Determines whether two sequences are equal without considering any specific order
    /// The order of elements in the sequences is irrelevant. The two sequences are considered to be equal
    /// if they contain the same elements in the same quantities.
    /// </summary>
    public static bool SequenceEqualAnyOrder<T>(this IEnumerable<T> first, IEnumerable<T> other)
    {
      return first.SequenceEqualAnyOrder( other, EqualityComparer<T>.Default );
    }

    /// <summary>
    /// Determines whether two sequences are equal without considering any specific order using a specified comparer.
    /// The order of elements in the sequences is irrelevant. The two sequences are considered to be equal
    /// if they contain the same elements in the same quantities according to the given comparer.
    /// </summary>
    public static bool SequenceEqualAnyOrder<T>(this IEnumerable<T> first, IEnumerable<T> other, IEqualityComparer<T> comparer)
    {
      // Pre-sizing is only a hint. Sequences with no cheap count get a default-sized dictionary.
      var estimated = first.EstimateCount();

      IDictionary<T, int> counts;
      if (estimated != null)
      {
        // Elements become dictionary keys, so a null element throws ArgumentNullException.
        counts = new Dictionary<T, int>(estimated.Value, comparer);
      }
      else
      {
        counts = new Dictionary<T, int>(comparer);
      }

      int count;
      foreach (var item in first)
      {
        // On a miss TryGetValue sets count to 0, so the increment stores 1.
        counts.TryGetValue(item, out count);
        counts[item] = ++count;
      }

      // Each match decrements its tally and the entry is removed at zero. Example: first [a, a, b]
      // gives {a:2, b:1}. other [a, b, a] empties the map (true). other [a, b] leaves {a:1}
      // (false). An element with no tally returns false immediately.
      foreach (var item in other)
      {
        if (counts.TryGetValue(item, out count))
        {
          if (count == 1)
          {
            counts.Remove(item);
          }
          else
          {
            counts[item] = --count;
          }
        }
        else
        {
          return false;
        }
      }

      return (counts.Count == 0);
    }

    /// <summary>
    /// Estimates the number of elements in the enumerable.
    /// If no count can be estimated then null is returned.
    /// </summary>
    public static int? EstimateCount<T>(this IEnumerable<T> enumerable)
    {
      // Checked in order: non-generic ICollection, then ICollection<T>, then
      // IReadOnlyCollection<object>. The last matches only through covariance, so only
      // reference-type elements qualify.
      var nonGenericCollection = enumerable as ICollection;
      if (nonGenericCollection != null)
      {
        return nonGenericCollection.Count;
      }
      var collection = enumerable as ICollection<T>;
      if (collection != null)
      {
        return collection.Count;
      }
      var readOnlyCollection = enumerable as IReadOnlyCollection<object>;
      if (readOnlyCollection != null)
      {
        return readOnlyCollection.Count;
      }
      // Lazy sequences are not enumerated to count them.
      return null;
    }

    /// <summary>
    /// Returns the first element of a sequence, or a specified default value if the sequence contains no elements.
    /// </summary>
    public static T FirstOr<T>( this IEnumerable<T> enumerable, T defaultValue )
    {
      // Any existing first element is returned, even one equal to default(T). For example [0,
      // 5].FirstOr(7) returns 0.
      foreach( T item in enumerable )
        return item;
      return defaultValue;
    }

    /// <summary>
    /// Returns the first element of a sequence that satisfies a specified condition
    /// or a specified default value if no such element is found.
    /// </summary>
    public static T FirstOr<T>( this IEnumerable<T> enumerable, Func<T, bool> predicate, T defaultValue )
    {
      return enumerable.Where( predicate ).FirstOr( defaultValue );
    }
  }
}
