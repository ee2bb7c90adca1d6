using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace Evvovo.Cape.Common.Env.Util
{
    /// <summary>
    /// Represents a value for a specific env.
    /// </summary>
    [Serializable, XmlType]
    public class EnvValueItem<T>
    {
        /// <summary>
        /// Creates a new instance.
        /// </summary>
        public EnvValueItem()
        {
            // Matches the DefaultValue of Env: an item read from XML without env is the fallback.
            this.Env = EnvType.Unknown;
        }


        /// <summary>
        /// Creates a new instance.
        /// </summary>
        public EnvValueItem(EnvType env, T value)
        {
            // Env is the key of the owning EnvValue collection; changing it after the item is
            // added does not move it to the new key.
            this.Env = env;
            this.Value = value;
        }


        /// <summary>
        /// Gets the environment this value is defined for.
        /// </summary>
        [XmlAttribute("env"), DefaultValue(EnvType.Unknown)]
        public EnvType Env { get; set; }

        /// <summary>
        /// Gets the value.
        /// </summary>
        [XmlText]
        public T Value { get; set; }

        /// <summary>
        /// Returns a string that represents the current object.
        /// </summary>
        /// <returns>
        /// A string that represents the current object.
        /// </returns>
        public override string ToString()
        {
            return Value?.ToString();
        }
    }
}
