/*
 * Exercises the library's collection types and helpers with xUnit facts: a bag mapping each key to
 * several values, empty and read-only wrappers, singleton collections, a keyed collection,
 * sequence extensions, a weakly holding cache and dictionary, and a weak event subscription. Facts
 * that depend on garbage collection create their objects inside non-inlined helpers, so that no
 * local in the test method keeps those objects reachable when GC.Collect runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evvovo.Cape.Common.Collections;
using Evvovo.Cape.Common.Util;
using Xunit;

// Mono's runtime can crash when test classes load and run in parallel.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Evvovo.Cape.Common.Test
{
    public class CollectionsTest
    {
        [Fact]
        public void HashBagCountsValuesAndCopiesPairsPerKey()
        {
            var bag = new HashBag<string, int>();
            // The repeated 2 is stored once under "a", so the bag holds a={1,2}, b={3} and an
            // empty c. The Count of 3 below is the total of those values, not the number of keys.
            bag.Add("a", 1, 2, 2);
            bag.Add("b", 3);
            bag.Add("c", Enumerable.Empty<int>());
            Assert.Equal(3, bag.Count);
            // Enumeration yields one pair per key, including "c" with no values, and the test
            // expects the keys in insertion order.
            Assert.Equal(new[] { "a", "b", "c" }, Enumerable.ToArray<KeyValuePair<string, ICollection<int>>>(bag).Select(p => p.Key).ToArray());
            // RemoveValue without a key takes 2 out of whichever key holds it, here "a", which
            // leaves a={1}. Removing a value from the unknown key "x" reports false.
            Assert.True(bag.RemoveValue(2));
            Assert.False(bag.RemoveValue("x", 1));
            // Dropping key "b" with its value leaves Count at 1: the single 1 under "a", because
            // "c" adds nothing.
            Assert.True(bag.Remove("b"));
            Assert.Equal(1, bag.Count);
            IEnumerable<int> values;
            // For a missing key, TryGetValues returns false but still hands back an empty sequence
            // rather than null, while the indexer throws KeyNotFoundException.
            Assert.False(bag.TryGetValues("b", out values));
            Assert.Empty(values);
            Assert.Throws<KeyNotFoundException>(() => bag["b"]);

            // The read-only view shows the current contents, a={1}, and rejects Add with
            // NotSupportedException.
            var readOnly = CollectionUtils.ToReadOnly((IBag<string, int>)bag);
            Assert.Equal(new[] { 1 }, readOnly["a"]);
            Assert.Throws<NotSupportedException>(() => readOnly.Add("a", 5));
            // Casting to IReadOnlyBag selects that interface's enumeration, whose pair for "a"
            // carries exactly one value.
            Assert.Single(((IReadOnlyBag<string, int>)readOnly).Single(p => p.Key == "a").Value);
        }

        /// <summary>
        /// Adding a whole pair through ICollection counts each value in it, so a pair holding two
        /// values raises Count to 2. Removing that same pair takes both values away again.
        /// </summary>
        [Fact]
        public void HashBagCountsTheValuesOfAnAddedPair()
        {
            var pairs = (ICollection<KeyValuePair<string, ICollection<int>>>)new HashBag<string, int>();
            var pair = new KeyValuePair<string, ICollection<int>>("a", new List<int> { 1, 2 });
            pairs.Add(pair);
            Assert.Equal(2, ((HashBag<string, int>)pairs).Count);
            Assert.True(pairs.Remove(pair));
            Assert.Equal(0, ((HashBag<string, int>)pairs).Count);
        }

        [Fact]
        public void EmptyAndReadOnlyCollections()
        {
            // The empty list and the empty read-only list are expected to be one shared instance,
            // and that instance refuses Add.
            Assert.Same(CollectionUtils.GetEmptyList<int>(), CollectionUtils.GetEmptyReadOnlyList<int>());
            Assert.Empty(CollectionUtils.GetEmptyDictionary<string, int>());
            Assert.False(CollectionUtils.GetEmptyReadOnlyDictionary<string, int>().ContainsKey("x"));
            Assert.Empty(CollectionUtils.GetEmptySet<int>());
            Assert.False(CollectionUtils.GetEmptyEnumerator<int>().MoveNext());
            Assert.Empty(CollectionUtils.GetEmptyBag<int, int>().Keys);
            Assert.Equal(0, CollectionUtils.GetEmptyReadOnlyBag<int, int>().Count);
            Assert.Throws<NotSupportedException>(() => CollectionUtils.GetEmptyList<int>().Add(1));

            var list = new List<int> { 1, 2 };
            // ToReadOnly wraps the list instead of copying it: the 3 added to the source
            // afterwards shows through the wrapper.
            var readOnlyList = CollectionUtils.ToReadOnly((IList<int>)list);
            list.Add(3);
            Assert.Equal(new[] { 1, 2, 3 }, readOnlyList);
            Assert.Throws<NotSupportedException>(() => readOnlyList[0] = 5);
            var set = CollectionUtils.ToReadOnly((ISet<int>)new HashSet<int> { 1 });
            // The read-only set still answers queries such as IsSubsetOf while refusing changes.
            Assert.True(set.IsSubsetOf(new[] { 1, 2 }));
            Assert.Throws<NotSupportedException>(() => set.Add(2));
            var dict = CollectionUtils.ToReadOnly((IDictionary<string, int>)new Dictionary<string, int> { { "a", 1 } });
            Assert.Equal(1, dict["a"]);
            Assert.Throws<NotSupportedException>(() => dict["a"] = 2);
            // CollectionUtils.Equals compares dictionaries by content, so the same key with a
            // different value makes them unequal.
            Assert.True(CollectionUtils.Equals(dict, new Dictionary<string, int> { { "a", 1 } }));
            Assert.False(CollectionUtils.Equals(dict, new Dictionary<string, int> { { "a", 2 } }));
        }

        [Fact]
        public void SingletonCollections()
        {
            var list = new SingletonList<string>("x");
            Assert.Equal(new[] { "x" }, list);
            // An absent item gives IndexOf -1, and any index other than 0 throws
            // ArgumentOutOfRangeException.
            Assert.Equal(-1, list.IndexOf("y"));
            Assert.Throws<ArgumentOutOfRangeException>(() => list[1]);

            var dict = new SingletonDictionary<string, int>("k", 7);
            Assert.Equal(7, dict["k"]);
            Assert.Equal(new[] { new KeyValuePair<string, int>("k", 7) }, dict);
            Assert.Throws<KeyNotFoundException>(() => dict["x"]);
            // A missing key makes the indexer throw, whereas TryGetValue only returns false.
            Assert.False(((IReadOnlyDictionary<string, int>)dict).TryGetValue("x", out _));

            var bag = new SingletonBag<string, int>("k", 1, 2);
            Assert.Equal(new[] { "k" }, bag.Keys);
            Assert.Equal(new[] { 1, 2 }, bag["k"]);
            // A pair whose value collection is null is still reported as contained when its key
            // matches.
            var contains = bag.Contains(new KeyValuePair<string, ICollection<int>>("k", null));
            Assert.True(contains);
            var array = new KeyValuePair<string, ICollection<int>>[1];
            bag.CopyTo(array, 0);
            Assert.Equal("k", array[0].Key);
            // Index 1 of a one-slot array leaves no room for the single pair, so CopyTo throws
            // ArgumentException.
            Assert.Throws<ArgumentException>(() => bag.CopyTo(array, 1));
        }

        /// <summary>
        /// Item type keyed by Name. Value shows which of two items sharing a key was kept.
        /// </summary>
        private sealed class Named
        {
            public string Name;
            public int Value;
        }

        [Fact]
        public void KeyedCollectionsAndSequenceHelpers()
        {
            // The comparer ignores case, so "a" and "A" are the same key.
            var keyed = new SimpleKeyedCollection<string, Named>(StringComparer.OrdinalIgnoreCase, 2, item => item.Name);
            keyed.AddRange(new[] { new Named { Name = "a", Value = 1 }, new Named { Name = "b", Value = 2 } });
            // Put replaces the item stored under "a" with "A" (Value 3). The replacement ends up
            // after "b", at index 1, so it is not kept at the old position.
            keyed.Put(new Named { Name = "A", Value = 3 });
            Assert.Equal(new[] { "A", "b" }, keyed.Keys.OrderBy(k => k, StringComparer.Ordinal));
            Assert.Equal(1, keyed.IndexOf("a"));
            Assert.Equal(3, keyed.GetOrDefault("a").Value);
            Assert.Equal(-1, keyed.IndexOf("z"));
            Named found;
            Assert.False(keyed.TryGetValue("z", out found));

            Assert.Equal(new[] { 1, 2, 3 }, new[] { 3, 1, 2 }.Sort());
            Assert.Equal(new[] { 3, 2, 1 }, new[] { 3, 1, 2 }.SortDescending());
            Assert.Equal(new[] { 1, 2, 3 }, EnumerableExtensions.Concat(new[] { 1 }, 2, 3));
            // SequenceEqualAnyOrder compares elements with their counts in any order, so dropping
            // the second 1 makes the sequences differ.
            Assert.True(new[] { 1, 1, 2 }.SequenceEqualAnyOrder(new[] { 1, 2, 1 }));
            Assert.False(new[] { 1, 1, 2 }.SequenceEqualAnyOrder(new[] { 1, 2 }));
            // The test expects null for a sequence produced by Enumerable.Range.
            Assert.Null(Enumerable.Range(0, 3).EstimateCount());
            Assert.Equal(7, new int[0].FirstOr(7));
            // FirstOr falls back only for an empty sequence or when nothing matches; a first
            // element equal to 0 is still returned.
            Assert.Equal(0, new[] { 0, 5 }.FirstOr(7));
            Assert.Equal(0, new[] { 3, 0 }.FirstOr(x => x < 1, 7));
            Assert.True(new List<int>().IsEmpty());
            var set = new HashSet<int> { 1 };
            // AddRange returns true when at least one item was new (2 here), and false when every
            // item was already present.
            Assert.True(set.AddRange(new[] { 1, 2 }));
            Assert.False(set.AddRange(new[] { 2 }));
        }

        [Fact]
        public void KeyedCollectionOfValuesBelowTheThresholdFindsNoMissingKey()
        {
            // Two items, fewer than the numeric argument 5, must still let TryGetValue miss on the
            // absent key 7 and find 0.
            var numbers = new SimpleKeyedCollection<int, int>(EqualityComparer<int>.Default, 5, item => item) { 0, 1 };
            int found;
            Assert.False(numbers.TryGetValue(7, out found));
            Assert.True(numbers.TryGetValue(0, out found));
        }

        private sealed class Value
        {
        }

        [Fact]
        public void CacheHoldsValuesWeakly()
        {
            int built = 0;
            // The factory runs once per key while the value stays cached: the second read returns
            // the same object and built stays 1. After Remove, reading key 1 builds a new object.
            var cache = new Cache<int, Value>(key => { built++; return new Value(); });
            var first = cache[1];
            Assert.Same(first, cache[1]);
            Assert.Equal(1, built);
            Assert.True(cache.Remove(1));
            Assert.NotSame(first, cache[1]);
            // A null key makes GetValue throw ArgumentNullException.
            Assert.Throws<ArgumentNullException>(() => new Cache<string, Value>(k => null).GetValue(null));

            var dict = new WeakValueDictionary<int, Value>();
            // The value added in the helper has no strong reference left. After a full collection
            // and pending finalizers, the entry reads as null and CountValid drops to 0.
            AddCollectable(dict);
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Assert.Null(dict[1]);
            Assert.Equal(0, dict.CountValid);
            // Add on key 1 succeeds once its old value has been collected. A second Add on that
            // key while its value is still alive (first is held by a local) throws
            // ArgumentException.
            dict.Add(1, first);
            Assert.Same(first, dict[1]);
            Assert.Throws<ArgumentException>(() => dict.Add(1, new Value()));
        }

        /// <summary>
        /// NoInlining keeps the new Value inside this frame, so the caller holds no reference to it
        /// when the test collects.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static void AddCollectable(WeakValueDictionary<int, Value> dict)
        {
            dict.Add(1, new Value());
        }

        private sealed class Source
        {
            public event EventHandler<EventArgs> Raised;

            /// <summary>
            /// Counts the delegates in the invocation list, so the test can see whether a
            /// subscription was removed.
            /// </summary>
            public int HandlerCount { get { return Raised == null ? 0 : Raised.GetInvocationList().Length; } }

            public void Raise()
            {
                // Copying the delegate to a local before the null check means a handler removed
                // between the check and the call cannot cause a null invocation.
                var raised = Raised;
                if (raised != null)
                    raised(this, EventArgs.Empty);
            }
        }

        private sealed class Listener
        {
            public int Calls;
        }

        [Fact]
        public void WeakEventSubscriptionForwardsAndLetsTheListenerGo()
        {
            var source = new Source();
            var listener = new Listener();
            // Register subscribes a forwarder to the source's event: one Raise bumps Calls once,
            // and Deregister takes the handler off the event again.
            var handler = Register(source, listener);
            source.Raise();
            Assert.Equal(1, listener.Calls);
            handler.Deregister();
            Assert.Equal(0, source.HandlerCount);

            // The listener created in RegisterCollectable is reachable only weakly, so it dies in
            // the collection. By the time the following Raise returns, the subscription has
            // removed itself from the source.
            var weak = RegisterCollectable(source);
            GC.Collect();
            GC.WaitForPendingFinalizers();
            Assert.False(weak.IsAlive);
            source.Raise();
            Assert.Equal(0, source.HandlerCount);

            int captured = 0;
            // A forwarding lambda that captures the local captured is rejected with
            // ArgumentException, whereas the lambda in Register, which touches only its
            // parameters, is accepted.
            Assert.Throws<ArgumentException>(() => WeakEventHandler<EventArgs>.Register(source,
                (s, h) => s.Raised += h, (s, h) => s.Raised -= h, listener, (l, s, e) => captured++));
        }

        /// <summary>
        /// Subscribes through add and remove lambdas, with a forwarder that receives listener,
        /// sender and args. The returned handle's Deregister undoes the subscription.
        /// </summary>
        private static WeakEventHandler Register(Source source, Listener listener)
        {
            return WeakEventHandler<EventArgs>.Register(source, (s, h) => s.Raised += h, (s, h) => s.Raised -= h,
                listener, (l, s, e) => l.Calls++);
        }

        /// <summary>
        /// Returns only a WeakReference, so nothing holds the listener strongly once this
        /// non-inlined method returns.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        private static WeakReference RegisterCollectable(Source source)
        {
            var listener = new Listener();
            Register(source, listener);
            return new WeakReference(listener);
        }
    }
}
