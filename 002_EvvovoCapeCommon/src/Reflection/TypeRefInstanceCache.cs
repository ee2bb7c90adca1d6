using Evvovo.Cape.Common.Collections;
using System;
using System.Reflection;

namespace Evvovo.Cape.Common.Reflection
{
    /// <summary>
    /// A cache for preinitialized type references.
    /// </summary>
    /// <typeparam name="T">The result type of the instances.</typeparam>
    public class TypeRefInstanceCache<T> where T : class
    {
        private readonly Assembly contextAssembly;
        private readonly Cache<TypeRef, object> instances;

        /// <summary>
        /// Initializes a new <see cref="TypeRefInstanceCache{T}"/> instance.
        /// </summary>
        public TypeRefInstanceCache()
            : this(Assembly.GetCallingAssembly())
        {
        }

        /// <summary>
        /// Initializes a new <see cref="TypeRefInstanceCache{T}"/> instance.
        /// </summary>
        public TypeRefInstanceCache(Assembly contextAssembly)
        {
            if (contextAssembly == null)
            {
                throw new ArgumentNullException("contextAssembly");
            }
            this.contextAssembly = contextAssembly;
            // Each TypeRef gets one instance, created on first access using the context assembly.
            instances = new Cache<TypeRef, object>(
                typeRef => typeRef.CreateInstance(this.contextAssembly)
            );
        }

        /// <summary>
        /// Gets the value associated with the specified key. If there is already an
        /// instance for the type reference, that previously created object is
        /// returned. Otherwise a new one is returned.
        /// </summary>
        /// <exception cref="InvalidCastException">
        /// The stored instance is not a object of the expected type.
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="typeRef"/> is <c>null</c>.
        /// </exception>
        public T this[TypeRef typeRef]
        {
            // The cast happens on every read, so a type that does not derive from T throws
            // InvalidCastException each time.
            get { return (T)instances[typeRef]; }
        }
    }
}
