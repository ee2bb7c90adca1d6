using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// Helpers for sequences and enumerators.
    /// </summary>
    public static class EnumerableUtils
    {
        /// <summary>
        /// A sequence of the given items.
        /// </summary>
        public static IEnumerable<T> AsEnumerable<T>(params T[] items)
        {
            return items;
        }

        /// <summary>
        /// Projects each element of an enumerator, lazily.
        /// </summary>
        public static IEnumerator<TResult> Select<T, TResult>(this IEnumerator<T> source, Func<T, TResult> selector)
        {
            using (source)
            {
                while (source.MoveNext())
                {
                    yield return selector(source.Current);
                }
            }
        }
    }
}
