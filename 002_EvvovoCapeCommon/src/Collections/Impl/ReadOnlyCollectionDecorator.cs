/*
 * Hides a collection behind IReadOnlyCollection, forwarding Count and enumeration to it; no copy
 * is made, so changes to the inner collection show through, and this type exposes no member that
 * changes it.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// Shows a collection through IReadOnlyCollection only.
    /// </summary>
    public sealed class ReadOnlyCollectionDecorator<T> : IReadOnlyCollection<T>
    {
        private readonly ICollection<T> inner;

        public ReadOnlyCollectionDecorator(ICollection<T> inner)
        {
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }
            this.inner = inner;
        }

        public int Count { get { return inner.Count; } }
        public IEnumerator<T> GetEnumerator() { return inner.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
