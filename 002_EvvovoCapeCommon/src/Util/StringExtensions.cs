using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Evvovo.Cape.Common.Util
{
    /// <summary>
    /// Extensions for <see cref="string"/> class.
    /// </summary>
    public static class StringExtensions
    {
        /// <summary>
        /// Each umlaut expands to two ASCII characters, so ReplaceUmlauts output can be longer than
        /// its input.
        /// </summary>
        private static readonly Dictionary<char, string> umlauts = new Dictionary<char, string>
        {
            { 'Ä', "Ae" },
            { 'ä', "ae" },
            { 'Ö', "Oe" },
            { 'ö', "oe" },
            { 'Ü', "Ue" },
            { 'ü', "ue" },
            { 'ß', "ss" }
        };

        /// <summary>
        /// Indicates whether the specified string is <c>null</c> or an empty string
        /// ("").
        /// </summary>
        /// <param name="value">The string to test.</param>
        /// <returns>
        /// <c>true</c> if value parameter is null or an empty string ("");
        /// otherwise, <c>false</c>.
        /// </returns>
        public static bool IsEmpty(this string value)
        {
            // Kept as an extension so it can be called on a null reference without throwing.
            if (value == null)
            {
                return true;
            }
            return value.Length == 0;
        }

        /// <summary>
        /// Indicates whether the specified string is composed of digits
        /// (<c>0</c>..<c>9</c>).
        /// </summary>
        /// <param name="value">The string to test.</param>
        /// <returns>
        /// <c>true</c> if value parameter is not empty and composed only of digits;
        /// otherwise, <c>false</c>.
        /// </returns>
        public static bool IsDigits(this string value)
        {
            if (String.IsNullOrEmpty(value))
            {
                return false;
            }
            // Only ASCII digits count; other Unicode decimal digits such as Arabic-Indic ones
            // return false.
            return value.All(c => c >= '0' && c <= '9');
        }

        /// <summary>
        /// Determines whether this string instance contains any of the specified
        /// <paramref name="characters"/>.
        /// </summary>
        /// <returns>
        /// <c>true</c> if this string contains (at least) one of the specified
        /// characters; otherwise, <c>false</c> if the specified string can not be
        /// found.
        /// </returns>
        /// <param name="text">The text to test.</param>
        /// <param name="characters">The characters to search for.</param>
        public static bool ContainsAny(this string text, params char[] characters)
        {
            return ContainsAny(text, (ICollection<char>)characters);
        }

        /// <summary>
        /// Determines whether this string instance contains any of the specified
        /// <paramref name="characters"/>.
        /// </summary>
        /// <returns>
        /// <c>true</c> if this string contains (at least) one of the specified
        /// characters; otherwise, <c>false</c> if the specified string can not be
        /// found.
        /// </returns>
        /// <param name="text">The text to test.</param>
        /// <param name="characters">The characters to search for.</param>
        /// <exception cref="ArgumentNullException">
        /// <para><paramref name="text"/> is <c>null</c>.</para>
        /// <para>-or-</para>
        /// <para><paramref name="characters"/> is <c>null</c>.</para>
        /// </exception>
        public static bool ContainsAny(this string text, ICollection<char> characters)
        {
            if (text == null)
            {
                throw new ArgumentNullException("text");
            }
            if (characters == null)
            {
                throw new ArgumentNullException("characters");
            }
            // Lookup cost depends on the collection passed; an array as given via the params
            // overload is scanned linearly for every character.
            return text.Any(c => characters.Contains(c));
        }

        /// <summary>
        /// Determines whether this instance contains the specified
        /// <paramref name="value"/>.
        /// </summary>
        /// <param name="text">The text to search in.</param>
        /// <param name="value">The value to search for.</param>
        /// <param name="comparisonType">The kind of comparison to use.</param>
        /// <returns>
        /// <c>true</c> if the specified value parameter occurs within this string, or
        /// if value is the empty string (""); otherwise, <c>false</c>.
        /// </returns>
        /// <exception cref="NullReferenceException">
        /// <paramref name="text"/> is <c>null</c>.
        /// </exception>
        public static bool Contains(
            this string text,
            string value,
            StringComparison comparisonType)
        {
            // An empty value matches at index 0, so the result is true for any non-null text.
            return text.IndexOf(value, comparisonType) >= 0;
        }

        /// <summary>
        /// Replaces characters in a string according to a provided dictionary.
        /// </summary>
        /// <param name="text">The text in which replacements should take place.</param>
        /// <param name="replacements">
        /// A dictionary in which the keys represent characters which shall be replaced
        /// by the values associated with the corresponding keys.
        /// </param>
        /// <returns>
        /// A string in which the occurances of every key from the
        /// <paramref name="replacements"/> have been replaced by the correspondent
        /// value from that dictionary-<c>null</c>, if <paramref name="text"/> is
        /// <c>null</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="replacements"/> is <c>null</c>.
        /// </exception>
        public static string ReplaceChars(
            this string text, IDictionary<char, char> replacements)
        {
            // The dictionary is checked before the null text shortcut, so a null dictionary throws
            // even when text is null.
            if (replacements == null)
            {
                throw new ArgumentNullException("replacements");
            }
            if (text == null)
            {
                return null;
            }
            // Capacity equals the input length, which is exact because each character maps to
            // exactly one character.
            var sb = new StringBuilder(text.Length);
            foreach (char ch in text)
            {
                char replacement;
                if (replacements.TryGetValue(ch, out replacement))
                {
                    sb.Append(replacement);
                }
                else
                {
                    sb.Append(ch);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Replaces characters in a string according to a provided dictionary.
        /// </summary>
        /// <param name="text">The text in which replacements should take place.</param>
        /// <param name="replacements">
        /// A dictionary in which the keys represent characters with corresponding
        /// replacement text.
        /// </param>
        /// <returns>
        /// A string in which the occurances of every key from the
        /// <paramref name="replacements"/> have been replaced by the correspondent
        /// value from that dictionary-<c>null</c>, if <paramref name="text"/> is
        /// <c>null</c>.
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="replacements"/> is <c>null</c>.
        /// </exception>
        public static string ReplaceChars(
            this string text, IDictionary<char, string> replacements)
        {
            if (replacements == null)
            {
                throw new ArgumentNullException("replacements");
            }
            if (text == null)
            {
                return null;
            }
            // Initial capacity is only a hint here; string replacements may make the result longer
            // or shorter.
            var sb = new StringBuilder(text.Length);
            foreach (char ch in text)
            {
                string replacement;
                if (replacements.TryGetValue(ch, out replacement))
                {
                    sb.Append(replacement);
                }
                else
                {
                    sb.Append(ch);
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// Replaces German umlauts in a string and the ß character by its ASCII
        /// representations (e.g. ä by ae, ß by ss).
        /// </summary>
        /// <param name="text">The text in which replacements should take place.</param>
        /// <returns>
        /// A string in which the occurances of every special German character has been
        /// replaced-<c>null</c>, if <paramref name="text"/> is <c>null</c>.
        /// </returns>
        public static string ReplaceUmlauts(this string text)
        {
            return ReplaceChars(text, umlauts);
        }

        /// <summary>
        /// Replace the first occurance of a substring.
        /// </summary>
        /// <param name="text">The text on which to perform the replacement.</param>
        /// <param name="search">A <see cref="string"/> to be replaced.</param>
        /// <param name="replacement">A <see cref="string"/> used to replace found
        /// occurrences of the substring.</param>
        /// <param name="comparisonType">The <see cref="StringComparison"/> with which
        /// to compare.</param>
        /// <returns>A <see cref="string"/> where the first occurance of
        /// <paramref name="search"/> is replaced with
        /// <paramref name="replacement"/>.</returns>
        public static string ReplaceOnce(this string text,
            string search, string replacement,
            StringComparison comparisonType = StringComparison.CurrentCulture)
        {
            if (text == null)
            {
                return null;
            }

            // A null search throws from IndexOf, and an empty search matches at 0, so the
            // replacement is prepended.
            int pos = text.IndexOf(search, comparisonType);
            if (pos < 0)
            {
                return text;
            }

            // Example: "a-b-c" with "-" and "+" gives "a+b-c"; only the first match changes.
            return text.Substring(0, pos)
                + replacement + text.Substring(pos + search.Length);
        }

        /// <summary>
        /// Replace the first occurance of a character.
        /// </summary>
        /// <param name="text">The text on which to perform the replacement.</param>
        /// <param name="search">A <see cref="char"/> to be replaced.</param>
        /// <param name="replacement">A <see cref="char"/> used to replace found
        /// occurrences of search.</param>
        /// <returns>A <see cref="string"/> where the first occurance of
        /// <paramref name="search"/> is replaced with
        /// <paramref name="replacement"/>.</returns>
        public static string ReplaceOnce(this string text,
            char search, char replacement)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.IndexOf(search);
            if (pos < 0)
            {
                return text;
            }

            return text.Substring(0, pos)
                + replacement.ToString() + text.Substring(pos + 1);
        }

        /// <summary>
        /// Get the part after the first occurence of a char.
        /// </summary>
        public static string SubstringAfter(this string text, char search)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.IndexOf(search);
            // When the character is absent the whole text is returned, not an empty string.
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(pos + 1);
        }

        /// <summary>
        /// Get the part after the first occurence of a substring.
        /// </summary>
        public static string SubstringAfter(this string text,
            string search, StringComparison comparisonType = StringComparison.CurrentCulture)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.IndexOf(search, comparisonType);
            if (pos == -1)
            {
                return text;
            }

            // An empty search matches at 0, so the whole text is returned.
            return text.Substring(pos + search.Length);
        }

        /// <summary>
        /// Get the part after the last occurence of a char.
        /// </summary>
        public static string SubstringAfterLast(this string text, char search)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.LastIndexOf(search);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(pos + 1);
        }

        /// <summary>
        /// Get the part after the last occurence of a substring.
        /// </summary>
        public static string SubstringAfterLast(this string text,
            string search, StringComparison comparisonType = StringComparison.CurrentCulture)
        {
            if (text == null)
            {
                return null;
            }

            // LastIndexOf with an empty search matches near the end, so the result may be empty.
            int pos = text.LastIndexOf(search, comparisonType);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(pos + search.Length);
        }

        /// <summary>
        /// Get the part before the first occurence of a char.
        /// </summary>
        public static string SubstringBefore(this string text, char search)
        {
            if (text == null)
            {
                return null;
            }

            // Absent character gives the whole text, so callers cannot tell "no match" from
            // "nothing after".
            int pos = text.IndexOf(search);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(0, pos);
        }

        /// <summary>
        /// Get the part before the first occurence of a substring.
        /// </summary>
        public static string SubstringBefore(this string text,
            string search, StringComparison comparisonType = StringComparison.CurrentCulture)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.IndexOf(search, comparisonType);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(0, pos);
        }

        /// <summary>
        /// Get the part before the last occurence of a char.
        /// </summary>
        public static string SubstringBeforeLast(this string text, char search)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.LastIndexOf(search);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(0, pos);
        }

        /// <summary>
        /// Get the part before the last occurence of a substring.
        /// </summary>
        public static string SubstringBeforeLast(this string text,
            string search, StringComparison comparisonType = StringComparison.CurrentCulture)
        {
            if (text == null)
            {
                return null;
            }

            int pos = text.LastIndexOf(search, comparisonType);
            if (pos == -1)
            {
                return text;
            }

            return text.Substring(0, pos);
        }

        /// <summary>
        /// Removes the specified charactes from the string.
        /// </summary>
        /// <param name="text">The text from which to remove characters.</param>
        /// <param name="chars">The characters to remove.</param>
        /// <returns>The input string with no occurrences of the specified characters or
        /// <c>null</c> if the input was <c>null</c>.</returns>
        public static string Remove(this string text, params char[] chars)
        {
            return Remove(text, (IEnumerable<char>)chars);
        }

        /// <summary>
        /// Removes the specified charactes from the string.
        /// </summary>
        /// <param name="text">The text from which to remove characters.</param>
        /// <param name="chars">The characters to remove.</param>
        /// <returns>The input string with no occurrences of the specified characters or
        /// <c>null</c> if the input was <c>null</c>.</returns>
        public static string Remove(this string text, IEnumerable<char> chars)
        {
            if (text == null)
            {
                return null;
            }

            // Null text returns before this check, so a null chars argument is accepted when text
            // is null.
            if (chars == null)
            {
                throw new ArgumentNullException("chars");
            }

            // A set gives constant-time lookup per character regardless of how many characters are
            // excluded.
            var excluded = new HashSet<char>(chars);
            return new string(text.Where(c => !excluded.Contains(c)).ToArray());
        }

        /// <summary>
        /// Gets the specified number of characters starting from the end of the
        /// string.
        /// </summary>
        /// <param name="value">The string.</param>
        /// <param name="length">The desired length of the substring.</param>
        /// <returns>The substring of the specified length.</returns>
        /// <exception cref="ArgumentNullException" >
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        /// <exception cref="ArgumentOutOfRangeException">
        /// <paramref name="length"/> is less than zero. 
        /// </exception>
        public static string Right(this string value, int length)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (length < 0)
            {
                throw new ArgumentOutOfRangeException(
                    "length", length, "Length is less than zero.");
            }
            // A length at or beyond the string's length returns the whole string rather than
            // throwing.
            if (length >= value.Length)
            {
                return value;
            }

            // Example: "abcdef" with length 2 gives "ef".
            return value.Substring(value.Length - length);
        }

        /// <summary>
        /// Appends the specified string to the end of a string if the string does not
        /// already end with this string.
        /// </summary>
        /// <param name="value">The string to apply the suffix to.</param>
        /// <param name="suffix">The string to append to the end of the string if
        /// missing.
        /// </param>
        /// <returns>A new string with suffixes removed.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string AppendIfMissing(this string value, string suffix)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            // IsEmpty treats null and "" alike, so a null suffix leaves the value unchanged.
            if (suffix.IsEmpty())
            {
                return value;
            }

            // Uses the culture-sensitive EndsWith of the current culture.
            if (!value.EndsWith(suffix))
            {
                value += suffix;
            }

            return value;
        }

        /// <summary>
        /// Appends the specified string to the end of a string if the string does not
        /// already end with this string.
        /// </summary>
        /// <param name="value">The string to apply the suffix to.</param>
        /// <param name="suffix">The string to append to the end of the string if
        /// missing.
        /// </param>
        /// <param name="comparisonType">One of the enumeration values that determines
        /// how this string and <paramref name="suffix"/> are compared.</param>
        /// <returns>A new string with suffixes removed.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string AppendIfMissing(this string value, string suffix,
            StringComparison comparisonType)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (suffix.IsEmpty())
            {
                return value;
            }
            if (!value.EndsWith(suffix, comparisonType))
            {
                value += suffix;
            }

            return value;
        }

        /// <summary>
        /// Appends the specified character to the end of a string if the string does
        /// not already end with this character.
        /// </summary>
        /// <param name="value">The string to apply the suffix to.</param>
        /// <param name="suffix">The character to append to the end of the string if
        /// missing.
        /// </param>
        /// <returns>A new string with suffixes removed.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string AppendIfMissing(this string value, char suffix)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // An empty string cannot end with the suffix, and indexing the last character would
            // fail, so the suffix alone is returned.
            if (value.Length == 0)
            {
                return suffix.ToString();
            }

            if (value[value.Length - 1] != suffix)
            {
                value += suffix.ToString();
            }

            return value;
        }

        /// <summary>
        /// Prepends the specified string to the beginning of a string if the string
        /// does not already start with this string.
        /// </summary>
        /// <param name="value">The string to apply the prefix to.</param>
        /// <param name="prefix">The string to prepend to the start of the string.
        /// </param>
        /// <returns>A new string without prefixes.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string PrependIfMissing(this string value, string prefix)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (prefix.IsEmpty())
            {
                return value;
            }

            // Uses the culture-sensitive StartsWith of the current culture.
            if (!value.StartsWith(prefix))
            {
                value = prefix + value;
            }

            return value;
        }

        /// <summary>
        /// Prepends the specified string to the beginning of a string if the string
        /// does not already start with this string.
        /// </summary>
        /// <param name="value">The string to apply the prefix to.</param>
        /// <param name="prefix">The string to prepend to the start of the string.
        /// </param>
        /// <param name="comparisonType">One of the enumeration values that determines
        /// how this string and <paramref name="prefix"/> are compared.</param>
        /// <returns>A new string without prefixes.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string PrependIfMissing(this string value, string prefix,
            StringComparison comparisonType)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            if (prefix.IsEmpty())
            {
                return value;
            }
            if (!value.StartsWith(prefix, comparisonType))
            {
                value = prefix + value;
            }

            return value;
        }

        /// <summary>
        /// Prepends the specified character to the beginning of a string if the string
        /// does not already start with this character.
        /// </summary>
        /// <param name="value">The string to apply the prefix to.</param>
        /// <param name="prefix">The character to prepend to the start of the string.
        /// </param>
        /// <returns>A new string without prefixes.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="value"/> is <c>null</c>.
        /// </exception>
        public static string PrependIfMissing(this string value, char prefix)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // Handled separately because value[0] would throw on an empty string.
            if (value.Length == 0)
            {
                return prefix.ToString();
            }

            if (value[0] != prefix)
            {
                value = prefix.ToString() + value;
            }

            return value;
        }

        /// <summary>
        /// Returns the string as segments of equal length, e.g. if the string is
        /// <c>555</c> and <c>segmentLength</c> is <c>1</c> a sequence of the strings
        /// ("5", "5", "5") is returned.
        /// </summary>
        /// <param name="value">The string to divide.</param>
        /// <param name="segmentLength">The maximum length of each segment.</param>
        /// <returns>A sequence of segments.</returns>
        public static IEnumerable<string> SplitBy(this string value, int segmentLength)
        {
            // Runs lazily: a null value only throws once enumeration starts, not at the call.
            int length = value.Length;
            int pos = 0;

            // A segmentLength of zero never advances pos, so the loop would not end for non-empty
            // input.
            while (pos < length)
            {
                // Example: "12345" with length 2 gives "12", "34", "5".
                yield return value.Substring(pos, Math.Min(segmentLength, length - pos));
                pos += segmentLength;
            }
        }

        /// <summary>
        /// Returns the string as segments of equal length; the last segment holds the
        /// remainder once <paramref name="max"/> segments are reached.
        /// </summary>
        /// <param name="value">The string to divide.</param>
        /// <param name="segmentLength">The maximum length of each segment.</param>
        /// <param name="max">The maximum number of segments.</param>
        /// <returns>A sequence of segments.</returns>
        public static IEnumerable<string> SplitBy(this string value,
            int segmentLength, int max)
        {
            int length = value.Length;
            int totalSegments = 0;

            int pos = 0;
            while (pos < length)
            {
                // The counter is incremented before the check, so the segment that reaches max
                // takes the rest of the string.
                if (++totalSegments >= max)
                {
                    yield return value.Substring(pos);
                    yield break;
                }

                yield return value.Substring(pos, Math.Min(segmentLength, length - pos));
                pos += segmentLength;
            }
        }
    }
}
