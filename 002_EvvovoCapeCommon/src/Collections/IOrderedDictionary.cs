using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    /// A dictionary that enumerates its entries in the order in which they were added.
    /// </summary>
    public interface IOrderedDictionary<TKey, TValue> : IDictionary<TKey, TValue>
    {
    }
}
