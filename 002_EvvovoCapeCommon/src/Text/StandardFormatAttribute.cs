using System;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Attribute for registering standard formats. Each format maps to a dedicated
    /// character (<see cref="char"/>).
    /// </summary>
    [AttributeUsage(
        AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Interface,
        AllowMultiple = true, Inherited = true)]
    public sealed class StandardFormatAttribute : Attribute
    {
        /// <summary>
        /// Instantiates a new <see cref="StandardFormatAttribute"/> for the generic
        /// format.
        /// </summary>
        public StandardFormatAttribute(string format)
            : this(Formatters.GenericFormat, format)
        {
        }

        /// <summary>
        /// Instantiates a new <see cref="StandardFormatAttribute"/>.
        /// </summary>
        /// <param name="alias">The format alias(-or-character).</param>
        /// <param name="format">The format.</param>
        /// <exception cref="ArgumentException">
        /// <paramref name="alias"/> is not a letter or a digit.
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="format"/> is <c>null</c>.
        /// </exception>
        public StandardFormatAttribute(char alias, string format)
        {
            // Letters and digits only, since these are the characters a format string uses as
            // keys.
            if (!Char.IsLetterOrDigit(alias))
            {
                throw new ArgumentException(
                    "Not a valid format character.", "alias");
            }
            if (format == null)
            {
                throw new ArgumentNullException("format");
            }

            this.Alias = alias;
            this.Format = format;
        }

        /// <summary>
        /// Gets the alias for the format string.
        /// </summary>
        public char Alias { get; }

        /// <summary>
        /// Gets the format string.
        /// </summary>
        public string Format { get; }
    }
}
