/*
 * Exercises the string extension helpers in three groups: checks and replacements, slicing around
 * separators, and conditional append or prepend with fixed-size splitting.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evvovo.Cape.Common.Util;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    public class StringExtensionsTest
    {
        [Fact]
        public void ChecksAndReplacements()
        {
            Assert.True(((string)null).IsEmpty());
            Assert.True("0123".IsDigits());
            Assert.False("12a".IsDigits());
            Assert.True("a-b".ContainsAny('x', '-'));
            Assert.True("ABC".Contains("b", StringComparison.OrdinalIgnoreCase));
            Assert.Equal("Aepfel Groesse", "Äpfel Größe".ReplaceUmlauts());
            Assert.Equal("a+b-c", "a-b-c".ReplaceOnce("-", "+"));
            Assert.Equal("x.b.c", "a.b.c".ReplaceOnce('a', 'x'));
            // Every occurrence of each listed character is removed, so "a-b-c" becomes "ac".
            Assert.Equal("ac", StringExtensions.Remove("a-b-c", 'b', '-'));
            // Mapping the tab to '1' gives "a11", and Remove(2) cuts it to "a1".
            Assert.Equal("a1", "a\t1".ReplaceChars(new Dictionary<char, char> { { '\t', '1' } }).Remove(2));
        }

        [Fact]
        public void Substrings()
        {
            Assert.Equal("b.c", "a.b.c".SubstringAfter('.'));
            Assert.Equal("c", "a.b.c".SubstringAfterLast("."));
            Assert.Equal("a", "a.b.c".SubstringBefore("."));
            Assert.Equal("a.b", "a.b.c".SubstringBeforeLast('.'));
            // With no separator present, the whole input is returned.
            Assert.Equal("abc", "abc".SubstringAfter('x'));
            Assert.Equal("ef", "abcdef".Right(2));
            // A count past the length returns the whole string.
            Assert.Equal("ab", "ab".Right(5));
            Assert.Throws<ArgumentOutOfRangeException>(() => "ab".Right(-1));
        }

        [Fact]
        public void AppendPrependAndSplit()
        {
            Assert.Equal("path\\", "path".AppendIfMissing('\\'));
            Assert.Equal("path\\", "path\\".AppendIfMissing("\\"));
            // The case-insensitive check finds ".TXT", so nothing is appended.
            Assert.Equal("a.TXT", "a.TXT".AppendIfMissing(".txt", StringComparison.OrdinalIgnoreCase));
            Assert.Equal("/x", "x".PrependIfMissing('/'));
            // An empty string still receives the prefix.
            Assert.Equal("/", "".PrependIfMissing('/'));
            Assert.Equal("--x", "--x".PrependIfMissing("--"));
            Assert.Equal(new[] { "12", "34", "5" }, "12345".SplitBy(2).ToArray());
            Assert.Equal(new[] { "a", "b", "c" }, "abc".SplitBy(1, 3).ToArray());
            // The second argument caps the number of pieces, and the last piece takes the rest:
            // "abcdef" in twos with a cap of 2 gives "ab" and "cdef".
            Assert.Equal(new[] { "ab", "cdef" }, "abcdef".SplitBy(2, 2).ToArray());
        }
    }
}
