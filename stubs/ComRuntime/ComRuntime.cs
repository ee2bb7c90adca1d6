// Stand-in for the COM runtime, which Mono lacks: no COM objects exist here, Marshal.ReleaseComObject
// and FinalReleaseComObject throw for other objects, and Marshal.GetActiveObject and
// Type.GetTypeFromProgID are not implemented. Install() patches these four at run time.
// It also mends Mono's SettingValueElement, which drops the value a user-level configuration
// inherits from the .config file (Reset) and a changed value when it is saved (Unmerge, HasValues), so that
// settings read and saved through user-level configurations work, and WindowsBase's
// WeakEventManager, whose bookkeeping Mono leaves unimplemented (WeakEvents.cs).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Xml;
using HarmonyLib;

namespace ComRuntime
{
    public static class ComRuntime
    {
        private static readonly object sync = new object();
        private static readonly Dictionary<string, object> running = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private static bool installed;

        /// <summary>
        /// Patches the COM members of Marshal and Type; later calls do nothing.
        /// </summary>
        public static void Install()
        {
            lock (sync)
            {
                if (installed)
                    return;
                var harmony = new Harmony("ComRuntime");
                var self = typeof(ComRuntime);
                harmony.Patch(typeof(Marshal).GetMethod("ReleaseComObject"), new HarmonyMethod(self.GetMethod("Release", BindingFlags.NonPublic | BindingFlags.Static)));
                harmony.Patch(typeof(Marshal).GetMethod("FinalReleaseComObject"), new HarmonyMethod(self.GetMethod("Release", BindingFlags.NonPublic | BindingFlags.Static)));
                harmony.Patch(typeof(Marshal).GetMethod("GetActiveObject", new[] { typeof(string) }), new HarmonyMethod(self.GetMethod("ActiveObject", BindingFlags.NonPublic | BindingFlags.Static)));
                foreach (var method in typeof(Type).GetMethods(BindingFlags.Public | BindingFlags.Static).Where(m => m.Name == "GetTypeFromProgID"))
                    harmony.Patch(method, new HarmonyMethod(self.GetMethod("TypeFromProgID", BindingFlags.NonPublic | BindingFlags.Static)));
                var reset = typeof(SettingValueElement).GetMethod("Reset", BindingFlags.NonPublic | BindingFlags.Instance);
                harmony.Patch(reset, new HarmonyMethod(self.GetMethod("ResetSettingValue", BindingFlags.NonPublic | BindingFlags.Static)));
                var unmerge = typeof(SettingValueElement).GetMethod("Unmerge", BindingFlags.NonPublic | BindingFlags.Instance);
                harmony.Patch(unmerge, postfix: new HarmonyMethod(self.GetMethod("UnmergeSettingValue", BindingFlags.NonPublic | BindingFlags.Static)));
                var elementUnmerge = typeof(ConfigurationElement).GetMethod("Unmerge", BindingFlags.NonPublic | BindingFlags.Instance);
                harmony.Patch(elementUnmerge, postfix: new HarmonyMethod(self.GetMethod("UnmergeSetting", BindingFlags.NonPublic | BindingFlags.Static)));
                var hasValues = typeof(ConfigurationElement).GetMethod("HasValues", BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { typeof(ConfigurationElement), typeof(ConfigurationSaveMode) }, null);
                harmony.Patch(hasValues, new HarmonyMethod(self.GetMethod("SettingValueHasValues", BindingFlags.NonPublic | BindingFlags.Static)));
                foreach (var name in new[] { "GetCurrentManager", "SetCurrentManager", "ProtectedAddListener", "ProtectedRemoveListener", "Remove", "DeliverEvent" })
                    harmony.Patch(typeof(System.Windows.WeakEventManager).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance),
                        new HarmonyMethod(typeof(WeakEvents).GetMethod(name, BindingFlags.NonPublic | BindingFlags.Static)));
                installed = true;
            }
        }

        /// <summary>
        /// Registers <paramref name="instance"/> as the running object of <paramref name="progId"/>,
        /// as a COM server does when it starts.
        /// </summary>
        public static void RegisterActiveObject(string progId, object instance)
        {
            lock (sync)
                running[progId] = instance;
        }

        /// <summary>
        /// Withdraws the running object of <paramref name="progId"/>, as a COM server does when it ends.
        /// </summary>
        public static void RevokeActiveObject(string progId)
        {
            lock (sync)
                running.Remove(progId);
        }

        // No object here holds a COM reference count: releasing one answers that none is left.
        private static bool Release(object o, ref int __result)
        {
            if (o == null)
                throw new ArgumentNullException("o");
            __result = 0;
            return false;
        }

        private static bool ActiveObject(string progID, ref object __result)
        {
            lock (sync)
            {
                if (!running.TryGetValue(progID, out __result))
                    throw new COMException("Operation unavailable: no running object for " + progID, unchecked((int)0x800401E3));
            }
            return false;
        }

        // A class of a loaded assembly whose ProgId attribute or full name fits.
        private static bool TypeFromProgID(object[] __args, ref Type __result)
        {
            var progID = (string)__args[0];
            var throwOnError = __args.Length > 2 && (bool)__args[2];
            __result = AppDomain.CurrentDomain.GetAssemblies()
                .Where(a => !a.IsDynamic)
                .SelectMany(SafeTypes)
                .FirstOrDefault(t => t.IsClass && (string.Equals(t.FullName, progID, StringComparison.OrdinalIgnoreCase)
                    || string.Equals(t.GetCustomAttribute<ProgIdAttribute>()?.Value, progID, StringComparison.OrdinalIgnoreCase)));
            if (__result == null && throwOnError)
                throw new COMException("Class not registered: " + progID, unchecked((int)0x80040154));
            return false;
        }

        // A setting value inherits the value of its parent element, unmodified.
        private static bool ResetSettingValue(ConfigurationElement parentElement, ref XmlNode ___node, ref XmlNode ___original)
        {
            var parent = parentElement as SettingValueElement;
            ___node = parent == null || parent.ValueXml == null ? null : parent.ValueXml.CloneNode(true);
            ___original = ___node;
            return false;
        }

        // The value is kept for saving, also one that equals its parent's.
        private static void UnmergeSettingValue(ConfigurationElement sourceElement, ref XmlNode ___node)
        {
            var source = sourceElement as SettingValueElement;
            if (source != null && source.ValueXml != null)
                ___node = source.ValueXml;
            // An empty value is written as an empty element: Mono's indenting writer would fill it
            // with white space.
            var element = ___node as XmlElement;
            if (element != null && element.InnerXml.Length == 0)
            {
                element = (XmlElement)element.CloneNode(false);
                element.IsEmpty = true;
                ___node = element;
            }
        }

        // A setting whose changed value is saved keeps its name and format, which identify it in
        // the file; one left unchanged is not written.
        private static void UnmergeSetting(ConfigurationElement __instance, ConfigurationElement sourceElement)
        {
            var setting = __instance as SettingElement;
            var source = sourceElement as SettingElement;
            if (setting != null && source != null && setting.Value.ValueXml != null)
            {
                setting.Name = source.Name;
                setting.SerializeAs = source.SerializeAs;
            }
        }

        // A setting value has something to save when it holds one.
        private static bool SettingValueHasValues(ConfigurationElement __instance, ref bool __result)
        {
            var element = __instance as SettingValueElement;
            if (element == null)
                return true;
            __result = element.ValueXml != null;
            return false;
        }

        private static IEnumerable<Type> SafeTypes(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                return e.Types.Where(t => t != null);
            }
        }
    }
}
