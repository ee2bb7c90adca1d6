using System;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Provides a default formatter for the samllest building blocks like e.g.
    /// integers or doubles.
    /// </summary>
    public sealed class DefaultFormatter : ICustomFormatter
    {
        /// <summary>
        /// The singleton instance
        /// </summary>
        public static readonly DefaultFormatter Instance = new DefaultFormatter();

        private DefaultFormatter()
        {
        }

        /// <summary>
        /// Formats a value according to its type.
        /// </summary>
        public string Format(string format, object arg, IFormatProvider formatProvider)
        {
            // Null formats as an empty string, never as "null".
            if (arg == null)
            {
                return string.Empty;
            }

            IFormattable formattable = arg as IFormattable;
            if (formattable != null)
            {
                // IFormattable is tried first so that the format string is honored for numbers and
                // dates.
                return formattable.ToString(format, formatProvider);
            }

            IConvertible convertible = arg as IConvertible;
            if (convertible != null)
            {
                // IConvertible has no format string, so only the provider applies here.
                return convertible.ToString(formatProvider);
            }

            return arg.ToString();
        }
    }
}
