using System.Collections.Generic;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// Equality and hash codes for values of any type.
    /// </summary>
    public static class ObjectUtils
    {
        /// <summary>
        /// Compares through the default equality comparer of T; two nulls are equal.
        /// </summary>
        public static bool Equals<T>(T first, T second)
        {
            return EqualityComparer<T>.Default.Equals(first, second);
        }

        /// <summary>
        /// A hash code over the content of a sequence, so that equal contents hash alike.
        /// </summary>
        public static int GetHashCode<T>(IEnumerable<T> values)
        {
            int hash = 17;
            if (values != null)
            {
                foreach (T value in values)
                {
                    hash = (hash * 23) + EqualityComparer<T>.Default.GetHashCode(value);
                }
            }
            return hash;
        }
    }
}
