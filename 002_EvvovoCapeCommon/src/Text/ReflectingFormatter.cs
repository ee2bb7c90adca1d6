using System;
using System.Collections.Generic;
using System.Reflection;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Implements a reflection based formatter that can be used for arbitrary types.
    /// Allows customization using attributes.
    /// </summary>
    internal sealed class ReflectingFormatter : KeyedFormatterBase<object>
    {
        private readonly Type forType;
        private readonly IDictionary<char, string> standardFormats;
        private readonly IDictionary<char, PropertyInfo> mappedFields;

        /// <summary>
        /// Initializes a new <see cref="ReflectingFormatter"/> instance.
        /// </summary>
        /// <param name="forType">The type the formatter is build for.</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="forType"/> is <c>null</c>.</para>
        /// <para>-or-</para>
        /// <para><paramref name="standardFormats"/> is <c>null</c>.</para>
        /// <para>-or-</para>
        /// <para><paramref name="mappedFields"/> is <c>null</c>.</para>
        /// </exception>
        public ReflectingFormatter(Type forType,
            IDictionary<char, string> standardFormats,
            IDictionary<char, PropertyInfo> mappedFields)
        {
            if (forType == null)
            {
                throw new ArgumentNullException("forType");
            }
            if (standardFormats == null)
            {
                throw new ArgumentNullException("standardFormats");
            }
            if (mappedFields == null)
            {
                throw new ArgumentNullException("mappedFields");
            }

            this.forType = forType;
            this.standardFormats = standardFormats;
            this.mappedFields = mappedFields;
        }

        /// <summary>
        /// Gets the default format for the formatter. Overwritten by specifying a custom
        /// format or <c>null</c> for no format or empty string.
        /// </summary>
        protected override string DefaultFormat
        {
            get
            {
                // The 'G' key is the default only when it is mapped; otherwise an unformatted call
                // gives an empty string.
                if (standardFormats.ContainsKey(Formatters.GenericFormat)
                    || mappedFields.ContainsKey(Formatters.GenericFormat))
                {
                    return Formatters.GenericFormat.ToString();
                }
                return null;
            }
        }

        /// <summary>
        /// Implements the getting of the value.
        /// </summary>
        protected override object GetValue(
            object instance, char key, IFormatProvider formatProvider)
        {
            PropertyInfo info;
            // Property mappings win over a standard format registered for the same key.
            if (mappedFields.TryGetValue(key, out info))
            {
                // The raw property value is returned and appended through StringBuilder, so its
                // ToString is used, not a format.
                return info.GetValue(instance, null);
            }

            string format;
            if (standardFormats.TryGetValue(key, out format))
            {
                // A standard format is expanded recursively; a format that contains its own key
                // would recurse without end.
                return this.FormatImpl(format, instance, formatProvider);
            }

            // Unmapped characters stand for themselves, which is how separators such as spaces
            // pass through.
            return key.ToString();
        }
    }
}
