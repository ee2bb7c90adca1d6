using System;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Provides base class for strongly typed formatters.
    /// </summary>
    public abstract class CustomFormatterBase<T> : ICustomFormatter, IFormatProvider
    {
        /// <summary>
        /// Formats an object implementation.
        /// </summary>
        /// <param name="format">Format string.</param>
        /// <param name="arg">The value to format.</param>
        /// <param name="formatProvider">The format provider.</param>
        /// <returns>The formatted value.</returns>
        protected abstract string FormatImpl(string format, T arg, IFormatProvider formatProvider);

        /// <summary>
        /// Formats an object value.
        /// </summary>
        /// <param name="format">Format string.</param>
        /// <param name="arg">The value to format.</param>
        /// <param name="formatProvider">The format provider.</param>
        /// <returns>The formatted value.</returns>
        public string Format(string format, object arg, IFormatProvider formatProvider)
        {
            // A null arg never matches "is T", so it goes to the default formatter, which returns
            // an empty string.
            if (arg is T)
            {
                // Return implementation value
                return FormatImpl(format, (T)arg, formatProvider);
            }

            // Pass on to default formatter
            return DefaultFormatter.Instance.Format(format, arg, formatProvider);
        }

        /// <summary>
        /// Gets a specific formatter type.
        /// </summary>
        /// <param name="formatType">Type of the format to retrieve.</param>
        /// <returns>The formatter type (as object).</returns>
        public object GetFormat(Type formatType)
        {
            // Returning itself lets this object serve as the provider for String.Format so that
            // its Format method is called.
            if (formatType == typeof(ICustomFormatter))
            {
                return this;
            }

            return null;
        }
    }
}
