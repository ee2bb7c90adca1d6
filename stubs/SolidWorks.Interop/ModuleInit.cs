// Installs the COM runtime stand-in when this assembly is loaded, before the code looks up the
// SolidWorks ProgId.
namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute
    {
    }
}

namespace SolidWorks.Interop
{
    internal static class ModuleInit
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Run()
        {
            ComRuntime.ComRuntime.Install();
        }
    }
}
