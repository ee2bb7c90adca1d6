using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only set without elements.
    /// </summary>
    public sealed class EmptySet<T> : ReadOnlySet<T>
    {
        public EmptySet()
            : base(new HashSet<T>())
        {
        }
    }
}
