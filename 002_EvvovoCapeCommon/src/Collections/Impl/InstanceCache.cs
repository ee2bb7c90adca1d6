using System;
using System.Collections.Concurrent;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// Holds one shared instance per type, created on the first request.
    /// </summary>
    public sealed class InstanceCache
    {
        private readonly ConcurrentDictionary<Type, object> instances = new ConcurrentDictionary<Type, object>();

        public T GetInstance<T>() where T : new()
        {
            return (T)instances.GetOrAdd(typeof(T), type => new T());
        }
    }
}
