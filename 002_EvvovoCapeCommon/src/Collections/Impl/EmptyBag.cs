/*
 * Answers every read of a bag as if no key were present: lookups fail, counts are zero and
 * enumeration yields nothing.
 */
using System.Collections.Generic;
using System.Linq;

namespace Evvovo.Cape.Common.Collections.Impl
{
    /// <summary>
    /// A read-only bag without keys.
    /// </summary>
    public sealed class EmptyBag<TKey, TValue> : ReadOnlyBagBase<TKey, TValue>
    {
        public override IEnumerable<TValue> this[TKey key]
        {
            // Throws for every key, so a caller that may meet an empty bag should use
            // TryGetValues, which hands out an empty sequence instead.
            get { throw new KeyNotFoundException("The bag is empty."); }
        }

        public override bool TryGetValues(TKey key, out IEnumerable<TValue> values)
        {
            // Set to an empty sequence rather than null, so the caller can enumerate it even after
            // false.
            values = Enumerable.Empty<TValue>();
            return false;
        }

        public override bool ContainsKey(TKey key)
        {
            return false;
        }

        public override IEnumerable<TKey> Keys { get { return Enumerable.Empty<TKey>(); } }

        public override int Count { get { return 0; } }

        public override IEnumerator<KeyValuePair<TKey, ICollection<TValue>>> GetEnumerator()
        {
            return default(EmptyEnumerator<KeyValuePair<TKey, ICollection<TValue>>>);
        }
    }
}
