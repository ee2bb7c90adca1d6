/*
 * Hands out one value through the IEnumerator protocol, tracking progress in a single position
 * field; Reset returns it to the start so the value can be enumerated again.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    /// Enumerates exactly one element.
    /// </summary>
    public sealed class SingletonEnumerator<T> : IEnumerator<T>
    {
        private readonly T value;
        private int position = -1;

        public SingletonEnumerator(T value)
        {
            this.value = value;
        }

        public T Current
        {
            get
            {
                if (position != 0)
                {
                    throw new InvalidOperationException("The enumerator is not positioned on the element.");
                }
                return value;
            }
        }

        object System.Collections.IEnumerator.Current { get { return Current; } }

        public bool MoveNext()
        {
            // Trace: the first call moves position from -1 to 0 and returns true; the second moves
            // it to 1 and returns false; later calls stop here, so position never passes 1.
            if (position > 0)
            {
                return false;
            }
            position++;
            return position == 0;
        }

        public void Reset()
        {
            position = -1;
        }

        public void Dispose()
        {
        }
    }
}
