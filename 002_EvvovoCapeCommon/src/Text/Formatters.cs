using Evvovo.Cape.Common.Collections;
using Evvovo.Cape.Common.Reflection;
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Evvovo.Cape.Common.Text
{
    /// <summary>
    /// Manages registration and lookup of formatters.
    /// </summary>
    public static class Formatters
    {
        /// <summary>
        /// Character for generic formats.
        /// </summary>
        public const char GenericFormat = 'G';

        /// <summary>
        /// Formatters are held weakly, so an unused one can be collected and is created again on
        /// the next lookup.
        /// </summary>
        private static readonly WeakValueDictionary<Type, ICustomFormatter> formatters =
            new WeakValueDictionary<Type, ICustomFormatter>();

        /// <summary>
        /// Gets a <see cref="ICustomFormatter"/> for a given type.
        /// </summary>
        /// <remarks>
        /// No explicit formatter registered result in the setup of a reflecting
        /// formatter while trying to fall back on the <see cref="DefaultFormatter"/>
        /// instance where needed.
        /// </remarks>
        /// <param name="forType">The type for which the formatter is request.</param>
        /// <returns>The formatter.</returns>
        public static ICustomFormatter GetInstance(Type forType)
        {
            ICustomFormatter formatter;
            // Lookup and insert are not atomic; concurrent callers may each create a formatter and
            // the last one is kept.
            if (!formatters.TryGetValue(forType, out formatter))
            {
                formatter = CreateFormatter(forType);
                formatters[forType] = formatter;
            }
            return formatter;
        }

        private static ICustomFormatter CreateFormatter(Type forType)
        {
            // Explicit formatter type check
            var attr = forType.GetCustomAttribute<FormatterAttribute>(true);
            var explicitFormatterType =
                attr != null ? attr.FormatterType : null;
            if (explicitFormatterType != null)
            {
                // The formatter type needs a public parameterless constructor or this throws.
                return (ICustomFormatter)Activator.CreateInstance(explicitFormatterType);
            }

            // Reflecting formatter
            var reflectionFormatter = CreateReflectionFormatter(forType);
            if (reflectionFormatter != null)
            {
                return reflectionFormatter;
            }

            // Fallback
            return DefaultFormatter.Instance;
        }

        private static ICustomFormatter CreateReflectionFormatter(Type forType)
        {
            var formats = new Dictionary<char, string>();
            var fields = new Dictionary<char, PropertyInfo>();

            foreach (var interfaceType in forType.GetInterfaces())
            {
                AddReflectedFields(interfaceType, formats, fields);
            }
            // The type is processed after its interfaces, so its own keys overwrite keys from
            // interfaces.
            AddReflectedFields(forType, formats, fields);

            // Standard formats alone do not create a reflecting formatter; at least one mapped
            // property is needed.
            if (fields.Count == 0)
            {
                return null;
            }

            return new ReflectingFormatter(forType, formats, fields);
        }

        private static void AddReflectedFields(Type forType,
            IDictionary<char, string> standardFormats,
            IDictionary<char, PropertyInfo> mappedFields)
        {
            var standardFormatArgs = forType.GetCustomAttributes<StandardFormatAttribute>(true);
            foreach (var arg in standardFormatArgs)
            {
                standardFormats[arg.Alias] = arg.Format;
            }

            foreach (var prop in forType.GetProperties(
                BindingFlags.Public | BindingFlags.NonPublic
                | BindingFlags.Instance | BindingFlags.FlattenHierarchy | BindingFlags.GetProperty))
            {
                FormatKeyAttribute attr = (FormatKeyAttribute)Attribute.GetCustomAttribute(prop, typeof(FormatKeyAttribute), true);
                if (attr != null)
                {
                    // When two properties use the same key, the one enumerated last wins.
                    mappedFields[attr.Key] = prop;
                }
            }
        }
    }
}
