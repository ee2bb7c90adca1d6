/*
 * Exposes a set for reading only: Count, Contains, CopyTo, the subset and overlap tests and
 * enumeration pass straight to the inner set, while every mutator throws NotSupportedException. No
 * copy is taken, so the view follows later changes to the inner set. The class is not sealed;
 * EmptySet derives from it over a new empty HashSet.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only view of a set: the reads go to the inner set, every mutator throws.
    /// </summary>
    public class ReadOnlySet<T> : ISet<T>, IReadOnlyCollection<T>
    {
        private readonly ISet<T> inner;

        public ReadOnlySet(ISet<T> inner)
        {
            if (inner == null)
            {
                throw new ArgumentNullException("inner");
            }
            this.inner = inner;
        }

        public int Count { get { return inner.Count; } }
        /// <summary>
        /// Reports true whatever the inner set is, so callers that check it can avoid the throwing
        /// mutators.
        /// </summary>
        public bool IsReadOnly { get { return true; } }
        public bool Contains(T item) { return inner.Contains(item); }
        public void CopyTo(T[] array, int arrayIndex) { inner.CopyTo(array, arrayIndex); }
        /// <summary>
        /// These tests accept any sequence, and whatever the inner set does with a null or
        /// duplicate-laden other applies here too.
        /// </summary>
        public bool IsProperSubsetOf(IEnumerable<T> other) { return inner.IsProperSubsetOf(other); }
        public bool IsProperSupersetOf(IEnumerable<T> other) { return inner.IsProperSupersetOf(other); }
        public bool IsSubsetOf(IEnumerable<T> other) { return inner.IsSubsetOf(other); }
        public bool IsSupersetOf(IEnumerable<T> other) { return inner.IsSupersetOf(other); }
        public bool Overlaps(IEnumerable<T> other) { return inner.Overlaps(other); }
        public bool SetEquals(IEnumerable<T> other) { return inner.SetEquals(other); }
        public IEnumerator<T> GetEnumerator() { return inner.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        /// <summary>
        /// ISet&lt;T&gt;.Add returns bool while ICollection&lt;T&gt;.Add returns void, so both
        /// exist: the public one for ISet and an explicit one for ICollection, and each throws.
        /// </summary>
        public bool Add(T item) { throw new NotSupportedException("Cannot add items to this collection."); }
        void ICollection<T>.Add(T item) { throw new NotSupportedException("Cannot add items to this collection."); }
        public void Clear() { throw new NotSupportedException("Cannot modify this set."); }
        public bool Remove(T item) { throw new NotSupportedException("Cannot modify this set."); }
        public void ExceptWith(IEnumerable<T> other) { throw new NotSupportedException("Cannot modify this set."); }
        public void IntersectWith(IEnumerable<T> other) { throw new NotSupportedException("Cannot modify this set."); }
        public void SymmetricExceptWith(IEnumerable<T> other) { throw new NotSupportedException("Cannot modify this set."); }
        public void UnionWith(IEnumerable<T> other) { throw new NotSupportedException("Cannot modify this set."); }
    }
}
