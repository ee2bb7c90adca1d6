// Stand-in for WindowsBase's WeakEventManager bookkeeping, which Mono leaves unimplemented: the
// managers of each type, and per source the listeners, held weakly; the first listener of a
// source starts the manager listening to it, the last one that leaves stops it.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows;

namespace ComRuntime
{
    internal static class WeakEvents
    {
        private static readonly object sync = new object();
        private static readonly Dictionary<Type, WeakEventManager> managers = new Dictionary<Type, WeakEventManager>();
        private static readonly ConditionalWeakTable<WeakEventManager, ConditionalWeakTable<object, List<WeakReference>>> listeners =
            new ConditionalWeakTable<WeakEventManager, ConditionalWeakTable<object, List<WeakReference>>>();

        /// <summary>
        /// Managers live in one table for the whole process, unlike WPF, which keeps them in a
        /// table that belongs to the calling thread's Dispatcher; here a manager set on one thread
        /// is returned on every thread.
        /// </summary>
        internal static bool GetCurrentManager(Type managerType, ref WeakEventManager __result)
        {
            lock (sync)
                managers.TryGetValue(managerType, out __result);
            return false;
        }

        internal static bool SetCurrentManager(Type managerType, WeakEventManager manager)
        {
            lock (sync)
                managers[managerType] = manager;
            return false;
        }

        private static List<WeakReference> ListOf(WeakEventManager manager, object source)
        {
            return listeners.GetOrCreateValue(manager).GetValue(source, s => new List<WeakReference>());
        }

        private static void Call(WeakEventManager manager, string method, object source)
        {
            typeof(WeakEventManager).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(manager, new[] { source });
        }

        internal static bool ProtectedAddListener(WeakEventManager __instance, object source, IWeakEventListener listener)
        {
            bool first;
            lock (sync)
            {
                var list = ListOf(__instance, source);
                list.RemoveAll(r => !r.IsAlive);
                first = list.Count == 0;
                list.Add(new WeakReference(listener));
            }
            if (first)
                Call(__instance, "StartListening", source);
            return false;
        }

        internal static bool ProtectedRemoveListener(WeakEventManager __instance, object source, IWeakEventListener listener)
        {
            bool last;
            lock (sync)
            {
                var list = ListOf(__instance, source);
                int before = list.Count;
                list.RemoveAll(r => !r.IsAlive || r.Target == listener);
                last = before > 0 && list.Count == 0;
            }
            if (last)
                Call(__instance, "StopListening", source);
            return false;
        }

        // Stops listening to the source and forgets its listeners.
        internal static bool Remove(WeakEventManager __instance, object source)
        {
            bool had;
            lock (sync)
            {
                var list = ListOf(__instance, source);
                had = list.Count > 0;
                list.Clear();
            }
            if (had)
                Call(__instance, "StopListening", source);
            return false;
        }

        internal static bool DeliverEvent(WeakEventManager __instance, object sender, EventArgs args)
        {
            IWeakEventListener[] targets;
            lock (sync)
                targets = ListOf(__instance, sender).Select(r => r.Target).OfType<IWeakEventListener>().ToArray();
            foreach (var listener in targets)
                listener.ReceiveWeakEvent(__instance.GetType(), sender, args);
            return false;
        }
    }
}
