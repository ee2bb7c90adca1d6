/*
 * Adds a bulk insert to any ISet<T>, reporting whether the set grew.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public static class SetExtensions
    {
        public static bool AddRange<T>(this ISet<T> set, IEnumerable<T> items)
        {
            if (set == null)
            {
                throw new ArgumentNullException("set");
            }
            if (items == null)
            {
                throw new ArgumentNullException("items");
            }

            // The |= operator, unlike ||, still passes every item to Add after the first success.
            // The result is true if any item was new, and false for empty input or all duplicates.
            bool anyChanges = false;
            foreach (T item in items)
            {
                anyChanges |= set.Add(item);
            }
            return anyChanges;
        }
    }
}
