/*
 * Base for lists that cannot be changed: Insert, RemoveAt, Add, Clear, Remove and the indexer
 * setter throw NotSupportedException, and IsReadOnly is true. Subclasses supply IndexOf, Contains,
 * CopyTo, Count, enumeration and GetValue. The indexer getter forwards to GetValue, so checking
 * the index range is the subclass's job.
 */
using System.Collections;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public abstract class ReadOnlyListBase<T> : IList<T>, IReadOnlyList<T>
    {
        public abstract int IndexOf(T item);

        protected abstract T GetValue(int index);
        public abstract bool Contains(T item);
        public abstract void CopyTo(T[] array, int arrayIndex);
        public abstract int Count { get; }
        public abstract IEnumerator<T> GetEnumerator();

        public void Insert(int index, T item)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void RemoveAt(int index)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        public T this[int index]
        {
            get { return GetValue(index); }
            set { throw new System.NotSupportedException("Cannot modify this list."); }
        }

        public void Add(T item)
        {
            throw new System.NotSupportedException("Cannot add items to this collection.");
        }

        public void Clear()
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        public bool IsReadOnly => true;

        public bool Remove(T item)
        {
            throw new System.NotSupportedException("Cannot modify this list.");
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
