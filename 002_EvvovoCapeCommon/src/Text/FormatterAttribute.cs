using Evvovo.Cape.Common.Reflection;
using System;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Attribute for assigning a formatter to a type.
    /// </summary>
    /// <remarks>
    /// It only makes sense to register formatters for types that implement
    /// <see cref="IFormattable"/>, <see cref="IFormatProvider"/> or
    /// <see cref="ICustomFormatter"/>.
    /// </remarks>
    [AttributeUsage(
        AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Interface,
        Inherited = true)]
    public class FormatterAttribute : Attribute
    {
        /// <summary>
        /// Gets the type of the registered formatter.
        /// </summary>
        /// <value>The type of the formatter or <c>null</c> if none is registered.
        /// </value>
        public Type FormatterType { get; }

        /// <summary>
        /// Initializes a new <see cref="FormatterAttribute"/> instance.
        /// </summary>
        /// <param name="formatterType">The type of the formatter.</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="formatterType"/> is <c>null</c>.
        /// </exception>
        /// <exception cref="ArgumentException">
        /// Actual <paramref name="formatterType"/>  is not of given type.
        /// </exception>
        public FormatterAttribute(Type formatterType)
        {
            if (formatterType == null)
            {
                throw new ArgumentNullException("formatterType");
            }

            // Checked when the attribute is constructed so Formatters can cast the created
            // instance without failing.
            if (!formatterType.IsOfType(typeof(ICustomFormatter)))
            {
                throw new ArgumentException(
                    "Not of type ICustomFormatter.", "formatterType");
            }
            this.FormatterType = formatterType;
        }
    }
}
