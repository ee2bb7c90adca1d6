using System.Collections.Generic;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// Helpers for arrays.
    /// </summary>
    public static class ArrayUtils
    {
        /// <summary>
        /// Compares two arrays element by element; two nulls are equal.
        /// </summary>
        public static bool ArrayEquals<T>(T[] first, T[] second)
        {
            if (ReferenceEquals(first, second))
            {
                return true;
            }
            if ((first == null) || (second == null) || (first.Length != second.Length))
            {
                return false;
            }
            var comparer = EqualityComparer<T>.Default;
            for (int i = 0; i < first.Length; i++)
            {
                if (!comparer.Equals(first[i], second[i]))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
