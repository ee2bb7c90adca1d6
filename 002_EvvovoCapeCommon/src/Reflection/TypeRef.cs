using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace Evvovo.Cape.Common.Reflection
{
    /// <summary>
    /// Declares a type reference.
    /// </summary>
    [Serializable]
    [XmlType("TypeRef")]
    public class TypeRef : IEquatable<TypeRef>
    {
        /// <summary>
        /// Gets the declared assembly name.
        /// </summary>
        [XmlAttribute("assembly")]
        public string AssemblyName { get; set; }

        /// <summary>
        /// Gets the declared fully qualified type name.
        /// </summary>
        [XmlAttribute("type")]
        public string TypeName { get; set; }

        /// <summary>
        /// Instantiates a new <see cref="TypeRef"/> class.
        /// </summary>
        public TypeRef()
        {
        }

        /// <summary>
        /// Instantiates a new <see cref="TypeRef"/> class.
        /// </summary>
        /// <param name="assemblyName">The name of the assembly.</param>
        /// <param name="typeName">The type's full name.</param>
        public TypeRef(string assemblyName, string typeName)
        {
            this.AssemblyName = assemblyName;
            this.TypeName = typeName;
        }

        /// <summary>
        /// Creates a type reference for a given type, taking assembly version into
        /// account.
        /// </summary>
        /// <param name="type">The type to reference.</param>
        public static TypeRef ForType(Type type)
        {
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }

            // Uses the full assembly name, so version and public key are part of the reference.
            return new TypeRef(type.Assembly.FullName, type.FullName);
        }

        /// <summary>
        /// Creates an instance of the referenced type by calling the parameterless
        /// constructor.
        /// </summary>
        /// <remarks>
        /// If no assembly name is set, the type is looked up in the context assembly
        /// or, if none is given, in the calling assembly.
        /// </remarks>
        /// <exception cref="ArgumentNullException">
        /// The type cannot be found in the assembly.
        /// </exception>
        /// <exception cref="MissingMethodException">
        /// No parameterless constructor is defined for this object.
        /// </exception>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public object CreateInstance(Assembly contextAssembly=null)
        {
            return Activator.CreateInstance(GetReferencedType(contextAssembly ?? Assembly.GetCallingAssembly()));
        }

        /// <summary>
        /// Gets the referenced type.
        /// </summary>
        /// <returns>Referenced type or <c>null</c> if the type cannot be resolved.</returns>
        public Type GetReferencedType(Assembly contextAssembly=null)
        {
            Assembly assembly;
            if (!string.IsNullOrEmpty(AssemblyName))
            {
                // Throws when the assembly cannot be loaded, instead of returning null.
                assembly = Assembly.Load(AssemblyName);
            }
            else if(contextAssembly != null)
            {
                assembly = contextAssembly;
            }
            else
            {
                // Assembly.GetCallingAssembly sees this method's caller; CreateInstance passes
                // its own caller's assembly instead.
                assembly = Assembly.GetCallingAssembly();
            }
            // Returns null for an unknown type; CreateInstance then passes null to Activator,
            // which throws ArgumentNullException.
            return assembly.GetType(TypeName, false);
        }

        /// <inheritdoc/>
        public override int GetHashCode()
        {
            // Hashes ignore case as Equals does.
            int hash = 27;
            hash = (13 * hash)
                + (AssemblyName != null ? StringComparer.OrdinalIgnoreCase.GetHashCode(AssemblyName) : 0);
            hash = (17 * hash)
                + (TypeName != null ? StringComparer.OrdinalIgnoreCase.GetHashCode(TypeName) : 0);
            return hash;
        }

        /// <inheritdoc/>
        public override bool Equals(object obj)
        {
            var other = obj as TypeRef;
            return Equals(other);
        }

        /// <inheritdoc/>
        public bool Equals(TypeRef other)
        {
            if (other == null)
            {
                return false;
            }
            return String.Equals(AssemblyName, other.AssemblyName, StringComparison.OrdinalIgnoreCase)
                && String.Equals(TypeName, other.TypeName, StringComparison.OrdinalIgnoreCase);
        }

        /// <inheritdoc/>
        public override string ToString()
        {
            return AssemblyName != null
                ? AssemblyName + "." + TypeName
                : TypeName;
        }
    }
}
