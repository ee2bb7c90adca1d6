using System;
using System.Collections.Generic;
using System.Text;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Defines extensions for <see cref="StringBuilder"/> class.
    /// </summary>
    public static class StringBuilderExtensions
    {
        /// <summary>
        /// Appends values that are joined together using a separator.
        /// </summary>
        /// <param name="builder">The <see cref="StringBuilder"/> to extend.</param>
        /// <param name="values">The values to append to the builder.</param>
        /// <param name="separator">The separator for the values.</param>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is <c>null</c>.</exception>
        /// <exception cref="ArgumentNullException"><paramref name="builder"/> is <c>null</c>.</exception>
        public static StringBuilder AppendJoined(this StringBuilder builder, IEnumerable<object> values, char separator)
        {
            if (builder == null)
            {
                throw new ArgumentNullException("builder");
            }
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }

            bool isFirst = true;
            foreach (var value in values)
            {
                // The separator goes before every value except the first, so an empty sequence
                // appends nothing.
                if (isFirst)
                {
                    isFirst = false;
                }
                else
                {
                    builder.Append(separator);
                }
                // A null value appends nothing while its separator is still written.
                builder.Append(value);
            }
            return builder;
        }

        /// <summary>
        /// Appends values that are joined together using a separator.
        /// </summary>
        /// <param name="builder">The <see cref="StringBuilder"/> to extend.</param>
        /// <param name="values">The values to append to the builder.</param>
        /// <param name="separator">The separator for the values.</param>
        /// <exception cref="ArgumentNullException"><paramref name="values"/> is <c>null</c>.</exception>
        /// <exception cref="ArgumentNullException"><paramref name="builder"/> is <c>null</c>.</exception>
        /// <exception cref="ArgumentNullException"><paramref name="separator"/> is <c>null</c>.</exception>
        public static StringBuilder AppendJoined(this StringBuilder builder, IEnumerable<object> values, string separator)
        {
            if (builder == null)
            {
                throw new ArgumentNullException("builder");
            }
            if (values == null)
            {
                throw new ArgumentNullException("values");
            }
            if (separator == null)
            {
                throw new ArgumentNullException("separator");
            }

            bool isFirst = true;
            foreach (var value in values)
            {
                if (isFirst)
                {
                    isFirst = false;
                }
                else
                {
                    builder.Append(separator);
                }
                builder.Append(value);
            }
            return builder;
        }
    }
}
