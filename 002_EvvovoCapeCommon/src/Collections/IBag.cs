using System.Collections.Generic;

namespace Evvovo.Cape.Common.Collections
{
    /// <summary>
    /// Read access to a multi-value map: each key holds a collection of values.
    /// </summary>
    public interface IReadOnlyBag<TKey, TValue> : IEnumerable<KeyValuePair<TKey, IReadOnlyCollection<TValue>>>
    {
        IEnumerable<TValue> this[TKey key] { get; }
        bool TryGetValues(TKey key, out IEnumerable<TValue> values);
        bool ContainsKey(TKey key);
        IEnumerable<TKey> Keys { get; }
        int Count { get; }
    }

    /// <summary>
    /// A multi-value map that can be changed: values are added and removed per key.
    /// </summary>
    public interface IBag<TKey, TValue> : ICollection<KeyValuePair<TKey, ICollection<TValue>>>, IReadOnlyBag<TKey, TValue>
    {
        new int Count { get; }
        void Add(TKey key, params TValue[] values);
        void Add(TKey key, IEnumerable<TValue> values);
        bool Remove(TKey key);
        bool RemoveValue(TKey key, TValue value);
        bool RemoveValue(TValue value);
        new IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator();
    }
}
