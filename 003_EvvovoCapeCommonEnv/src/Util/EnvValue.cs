using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Xml.Serialization;
using Evvovo.Cape.Common.Collections;

namespace Evvovo.Cape.Common.Env.Util
{
    /// <summary>
    /// Contains a list of values for each <see cref="EnvType"/>.
    /// </summary>
    [Serializable, XmlType]
    public class EnvValue<T> : IReadOnlyEnvValue<T>
    {
        /// <summary>
        /// Keyed by Env, so each environment holds at most one item; adding a second item with the
        /// same Env through Values fails in the keyed collection.
        /// </summary>
        private readonly KeyedCollectionEx<EnvType, EnvValueItem<T>> values;

        /// <summary>
        /// Creates a new instance.
        /// </summary>
        public EnvValue()
        {
            values = new SimpleKeyedCollection<EnvType, EnvValueItem<T>>(item => item.Env);
        }


        /// <summary>
        /// Creates a new instance with default value.
        /// </summary>
        public EnvValue(T defaultValue)
        {
            values = new SimpleKeyedCollection<EnvType, EnvValueItem<T>>(item => item.Env);
            // The Unknown entry acts as the fallback for every environment without its own item.
            values.Add(new EnvValueItem<T>(EnvType.Unknown, defaultValue));
        }


        /// <summary>
        /// Gets the values for all environments.
        /// </summary>
        [XmlElement("Item"), EditorBrowsable(EditorBrowsableState.Never)]
        public Collection<EnvValueItem<T>> Values
        {
            // Exposed for XmlSerializer, which fills the collection item by item on
            // deserialization; this is why the field is created in both constructors.
            get { return values; }
        }

        /// <summary>
        /// Gets the value for the specified environment.
        /// </summary>
        /// <param name="env">Target env.</param>
        /// <returns>The value or null.</returns>
        public T this[EnvType env]
        {
            get
            {
                // Lookup order: exact environment first, then the Unknown fallback, then
                // default(T).
                if (!values.TryGetValue(env, out var envItem))
                    envItem = values.GetOrDefault(EnvType.Unknown);

                if (envItem == null)
                    return default(T);

                return envItem.Value;
            }
            set
            {
                // Overwrites an existing item in place, so the item keeps its key; otherwise adds
                // a new one.
                if (values.TryGetValue(env, out var envItem))
                    envItem.Value = value;
                else
                    values.Add(new EnvValueItem<T>(env, value));
            }
        }

        /// <summary>
        /// Removes the specified env type and returns whether it was deleted or not.
        /// </summary>
        public bool Remove(EnvType env)
        {
            // Removing Unknown drops the fallback, so later reads of other missing environments
            // return default(T).
            return values.Remove(env);
        }
    }
}
