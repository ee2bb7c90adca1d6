using System;
using System.Globalization;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Re-usable base class of <see cref="IFormattable"/> implementors. Uses native
    /// formatting APIs.
    /// </summary>
    public abstract class FormattableBase : IFormattable
    {
        /// <summary>
        /// Formats the instance using the standard format and culture.
        /// </summary>
        /// <returns>The formatted representation.</returns>
        public sealed override string ToString()
        {
            // Uses a null format, so the formatter's default format applies.
            return ToString(null, CultureInfo.CurrentCulture);
        }

        /// <summary>
        /// Formats the instance using the specified format and culture.
        /// </summary>
        /// <param name="format">The format to use.</param>
        /// <param name="formatProvider">The format provider.</param>
        /// <returns>The formatted representation.</returns>
        public string ToString(string format, IFormatProvider formatProvider = null)
        {
            // The runtime type is used, so attributes on derived classes take effect.
            return Formatters.GetInstance(GetType())
                .Format(format, this, formatProvider);
        }
    }
}
