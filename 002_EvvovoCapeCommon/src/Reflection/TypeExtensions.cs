using System;

namespace Evvovo.Cape.Common.Reflection
{
    /// <summary>
    /// Extensions for the <see cref="Type"/> class.
    /// </summary>
    public static class TypeExtensions
    {
        /// <summary>
        /// Determines whether given type is of a specified base type. If the
        /// <paramref name="ofType"/> is a generic type definition this methods tests
        /// for it and takes base types and implemented interfaces into account.
        /// </summary>
        public static bool IsOfType(this Type type, Type ofType)
        {
            if (type == ofType)
            {
                return true;
            }
            // A generic definition such as List<> is never assignable from a constructed type, so
            // it needs its own walk.
            if (ofType.IsGenericTypeDefinition)
            {
                if (ofType.IsInterface)
                {
                    return ImplementsGenericInterfaceDefinition(type, ofType);
                }

                return ExtendsGenericTypeDefinition(type, ofType);
            }

            return ofType.IsAssignableFrom(type);
        }

        private static bool ExtendsGenericTypeDefinition(Type type, Type baseType)
        {
            do
            {
                // Starts at the type itself, so a constructed List<int> matches List<>.
                if (type.IsGenericType && type.GetGenericTypeDefinition() == baseType)
                {
                    return true;
                }

                type = type.BaseType;
            }
            while (type != null);
            return false;
        }

        private static bool ImplementsGenericInterfaceDefinition(Type type, Type interfaceType)
        {
            if (type.IsGenericType && type.GetGenericTypeDefinition() == interfaceType)
            {
                return true;
            }
            foreach (Type definedType in type.GetInterfaces())
            {
                if (definedType.IsGenericType
                    && definedType.GetGenericTypeDefinition() == interfaceType)
                {
                    return true;
                }
            }
            return false;
        }
    }
}
