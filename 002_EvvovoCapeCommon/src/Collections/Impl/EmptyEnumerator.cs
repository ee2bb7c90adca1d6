/*
 * A struct enumerator over no elements: MoveNext always gives false, Current always throws, and
 * Reset and Dispose have nothing to undo, so default(EmptyEnumerator<T>) is usable without
 * construction.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// Enumerates nothing; its default value is ready to use.
    /// </summary>
    public struct EmptyEnumerator<T> : IEnumerator<T>
    {
        public T Current { get { throw new InvalidOperationException("The enumerator is empty."); } }

        object System.Collections.IEnumerator.Current { get { return Current; } }

        public bool MoveNext()
        {
            return false;
        }

        public void Reset()
        {
        }

        public void Dispose()
        {
        }
    }
}
