/*
 * Read-only list holding one value, built on ReadOnlyListBase, so the indexer getter reaches
 * GetValue and every change throws. Membership uses object.Equals, so a list holding null contains
 * null.
 */
using System;
using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    public class SingletonList<T> : ReadOnlyListBase<T>
    {
        private readonly T value;

        public SingletonList(T value)
        {
            this.value = value;
        }

        /// <summary>
        /// Only 0 or -1 can come back, because the single element sits at index 0.
        /// </summary>
        public override int IndexOf(T item)
        {
            if (Contains(item))
            {
                return 0;
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// Only index 0 is valid. Any other index, negative ones included, throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        protected override T GetValue(int index)
        {
            if (index != 0)
            {
                throw new ArgumentOutOfRangeException("index", "Index out of range.");
            }
            return value;
        }

        public override bool Contains(T item)
        {
            return object.Equals(item, value);
        }

        public override void CopyTo(T[] array, int arrayIndex)
        {
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            if (arrayIndex < 0)
            {
                throw new ArgumentOutOfRangeException("arrayIndex", "Invalid array index.");
            }

            // One free slot is enough. For example, an array of length 3 takes arrayIndex 0, 1 or
            // 2.
            if (array.Length <= arrayIndex)
            {
                throw new ArgumentException("No room in array.", "array");
            }

            array[arrayIndex] = value;
        }

        public override int Count { get { return 1; } }

        public override IEnumerator<T> GetEnumerator()
        {
            return new SingletonEnumerator<T>(value);
        }
    }
}
