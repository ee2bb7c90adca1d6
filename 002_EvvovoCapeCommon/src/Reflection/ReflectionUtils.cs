using System;
using System.Diagnostics;
using System.Reflection;

namespace Evvovo.Cape.Common.Reflection
{
    /// <summary>
    /// Provides helper methods for accessing types and assemblies.
    /// </summary>
    public static class ReflectionUtils
    {
        /// <summary>
        /// Gets the calling <see cref="MethodBase"/> using a <see cref="StackTrace"/>.
        /// </summary>
        public static MethodBase GetCallingMethod()
        {
            // Frame 0 is this method and frame 1 its caller, so frame 2 is the caller's caller;
            // inlining can shift the frames.
            return new StackTrace().GetFrame(2).GetMethod();
        }

        /// <summary>
        /// Get a string representation of the type without the assembly name. E.g. for
        /// a type <c>My.Namespace.MyType</c> from assembly <c>My.Namespace</c> only
        /// "MyType" will be returned.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <returns>The assembly relative name of the type without the assembly name.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="type"/> is <c>null</c>.
        /// </exception>
        public static string GetAssemblyRelativeName(Type type) 
        {
            if (type == null)
            {
                throw new ArgumentNullException("type");
            }
            string assemblyNamePrefix = type.Assembly.GetName().Name + ".";
            string typeName = type.FullName;
            // Compared case-insensitively, so the assembly name prefix is removed regardless of
            // case.
            if (typeName.StartsWith(assemblyNamePrefix, StringComparison.OrdinalIgnoreCase))
            {
                return typeName.Remove(0, assemblyNamePrefix.Length);
            }
            return typeName;
        }
    }
}
