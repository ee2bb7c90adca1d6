using System;
using System.Globalization;
using System.Text;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Provides a base implementation for formatters which format a subject using a
    /// combination of an arbitrary, unqualified format string such as "G" or
    /// "A{0} B{1:x2}".
    /// </summary>
    public abstract class KeyedFormatterBase<T> : CustomFormatterBase<T>
    {
        /// <summary>
        /// The default format for the formatter. Overwritten by specifying a custom
        /// format or <c>null</c> for no format or empty string.
        /// </summary>
        protected abstract string DefaultFormat { get; }

        /// <summary>
        /// Implements the getting of the value.
        /// </summary>
        protected abstract object GetValue(
            T arg, char key, IFormatProvider formatProvider);

        /// <summary>
        /// Formats the implementation.
        /// </summary>
        protected sealed override string FormatImpl(
            string format, T arg, IFormatProvider formatProvider)
        {
            // Reached only for non-null arguments via Format; kept for direct calls by derived
            // classes.
            if (arg == null)
            {
                return string.Empty;
            }
            if (!typeof(T).IsInstanceOfType(arg))
            {
                return DefaultFormatter.Instance.Format(format, arg, formatProvider);
            }

            if (formatProvider == null)
            {
                formatProvider = CultureInfo.CurrentCulture;
            }

            // Use regular formatting if no custom format given
            if (format == null)
            {
                // A null format falls back to DefaultFormat; an empty format yields an empty
                // string without falling back.
                format = DefaultFormat;
                if (format == null)
                {
                    return string.Empty;
                }
            }

            StringBuilder sb = new StringBuilder();
            var chars = format.GetEnumerator();
            // A backslash makes the next character literal; a trailing lone backslash is dropped.
            bool isEscaped = false;
            while (chars.MoveNext())
            {
                char key = chars.Current;
                if (isEscaped)
                {
                    sb.Append(key);
                    isEscaped = false;
                }
                else if (key == '\\')
                {
                    isEscaped = true;
                }
                else
                {
                    // Every unescaped character is a key, so "A-B" looks up 'A', '-' and 'B'
                    // separately.
                    sb.Append(GetValue(arg, key, formatProvider));
                }
            }
            return sb.ToString();
        }
    }
}
