/*
 * Wraps a list and forwards every read to it, indexed access through GetValue included, without
 * copying; a change made to the inner list is seen by the next read here.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only view of a list.
    /// </summary>
    public sealed class ReadOnlyList<T> : ReadOnlyListBase<T>
    {
        private readonly IList<T> inner;

        public ReadOnlyList(IList<T> inner)
        {
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }
            this.inner = inner;
        }

        public override int IndexOf(T item) { return inner.IndexOf(item); }
        /// <summary>
        /// Range checking is left to the inner list's indexer.
        /// </summary>
        protected override T GetValue(int index) { return inner[index]; }
        public override bool Contains(T item) { return inner.Contains(item); }
        public override void CopyTo(T[] array, int arrayIndex) { inner.CopyTo(array, arrayIndex); }
        public override int Count { get { return inner.Count; } }
        public override IEnumerator<T> GetEnumerator() { return inner.GetEnumerator(); }
    }
}
