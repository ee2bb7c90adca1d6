/*
 * Builds a command-line argument string in one of two styles chosen by CreateInstance. Each Append
 * call adds one switch, optionally with a value, to a shared StringBuilder, and ToString returns
 * everything appended so far. Every switch is written with a leading space taken from its prefix,
 * so the result starts with a space. The value overloads first append the switch name through the
 * plain name overloads, then add the style's separator and the value.
 */
using System;
using System.Text;

namespace Evvovo.Cape.Common.IO
{
    public sealed class ArgumentBuilder
    {
        private readonly StringBuilder args = new StringBuilder();

        private readonly string shortPrefix;
        private readonly string longPrefix;
        private readonly string shortSeparator;
        private readonly string longSeparator;
        private readonly bool joinShortParams;

        private ArgumentBuilder(string shortPrefix, string longPrefix, string shortSeparator, string longSeparator, bool joinShortParams)
        {
            this.shortPrefix = shortPrefix;
            this.longPrefix = longPrefix;
            this.shortSeparator = shortSeparator;
            this.longSeparator = longSeparator;
            this.joinShortParams = joinShortParams;
        }

        public static ArgumentBuilder CreateInstance(ArgumentStyle style)
        {
            switch (style)
            {
                case ArgumentStyle.Windows:
                    // Windows style uses ' /' and ':' for both forms and never joins short
                    // letters, so Append('a', 'b') gives ' /a /b' and Append("out", 5) gives '
                    // /out:"5"'.
                    return new ArgumentBuilder(" /", " /", ":", ":", false);
                case ArgumentStyle.Unix:
                    // Unix style gives ' -ab' for Append('a', 'b'), ' --out="5"' for Append("out",
                    // 5) and ' -n 3' for Append('n', 3).
                    return new ArgumentBuilder(" -", " --", " ", "=", true);
                default:
                    throw new ArgumentException("Invalid argument style.", "style");
            }
        }

        /// <summary>Appends a long-form argument.</summary>
        public void Append(string name)
        {
            if (string.IsNullOrEmpty(name))
                throw new ArgumentException("Invalid argument name.", "name");

            args.Append(longPrefix).Append(name);
        }

        /// <summary>Appends a shortform of one or several 1-letter arguments.</summary>
        public void Append(params char[] names)
        {
            // Joined mode writes one prefix for all letters, while the other mode writes a prefix
            // before each letter. Every letter passes through CheckNameChar, which throws on a
            // control character.
            if (joinShortParams)
            {
                args.Append(shortPrefix);
                Array.ForEach(names, name => args.Append(CheckNameChar(name)));
            }
            else
            {
                Array.ForEach(names, name =>
                {
                    args.Append(shortPrefix);
                    args.Append(CheckNameChar(name));
                });
            }
        }

        public void Append(string name, int value)
        {
            Append(name);
            args.Append(longSeparator).Append('"').Append(value.ToString(System.Globalization.CultureInfo.InvariantCulture)).Append('"');
        }

        public void Append(string name, object value)
        {
            Append(name);
            // A null value appends nothing between the quotes, giving an empty quoted value.
            // Unlike the int overloads, the value's own ToString formatting is used.
            args.Append(longSeparator).Append('"').Append(value).Append('"');
        }

        public void Append(char name, int value)
        {
            Append(name);
            // This is the only value overload that writes its value without surrounding quotes.
            args.Append(shortSeparator).Append(value.ToString(System.Globalization.CultureInfo.InvariantCulture));
        }

        public void Append(char name, object value)
        {
            Append(name);
            args.Append(shortSeparator).Append('"').Append(value).Append('"');
        }

        public void Clear()
        {
            args.Clear();
        }

        public override string ToString()
        {
            return args.ToString();
        }

        private static char CheckNameChar(char name)
        {
            if (char.IsControl(name))
                throw new ArgumentException("Control characters are not allowed.", "name");

            return name;
        }
    }
}
