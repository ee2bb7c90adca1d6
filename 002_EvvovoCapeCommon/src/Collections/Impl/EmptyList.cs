/*
 * Every read reports absence: IndexOf gives -1, Contains false, Count zero, and GetValue throws
 * for any index, since none is in range.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only list without elements.
    /// </summary>
    public sealed class EmptyList<T> : ReadOnlyListBase<T>
    {
        public override int IndexOf(T item)
        {
            return -1;
        }

        protected override T GetValue(int index)
        {
            throw new ArgumentOutOfRangeException("index", "Index out of range.");
        }

        public override bool Contains(T item)
        {
            return false;
        }

        public override void CopyTo(T[] array, int arrayIndex)
        {
            // A null array is rejected even though nothing would be written; arrayIndex is not
            // checked.
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }
        }

        public override int Count { get { return 0; } }

        public override IEnumerator<T> GetEnumerator()
        {
            return default(EmptyEnumerator<T>);
        }
    }
}
