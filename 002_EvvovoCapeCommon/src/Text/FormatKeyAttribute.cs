using System;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Attribute for registering an alias to a property.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property, Inherited = true)]
    public sealed class FormatKeyAttribute : Attribute
    {
        /// <summary>
        /// Gets the key for the mapped property.
        /// </summary>
        public char Key { get; }

        /// <summary>
        /// Instantiates an new <see cref="FormatKeyAttribute"/>.
        /// </summary>
        public FormatKeyAttribute(char key)
        {
            // Not validated; any character, including one that is normally literal text, can
            // become a key.
            this.Key = key;
        }
    }
}
