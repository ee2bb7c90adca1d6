/*
 * Reads an INI-style file one key-value pair per Read call and tracks the current section in
 * Section, which keeps its value across calls until the next header. Blank lines and lines
 * starting with ';' are skipped, and Section is null before the first header.
 */
using System;
using System.IO;
using System.Text;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.IO
{
    public sealed class IniReader : IDisposable
    {
        private readonly StreamReader reader;

        public string Section { get; private set; }
        public string Name { get; private set; }
        public string Value { get; private set; }

        public bool Read()
        {
            string line;

            while (true)
            {
                line = reader.ReadLine();

                // At end of file, Name, Value and Section keep their last values.
                if (line == null)
                    return false; // no new knowledge

                line = line.Trim();

                if (line.IsEmpty() || line.StartsWith(";"))
                    continue;

                if (!line.StartsWith("["))
                    break;

                // Substring(1) drops the leading '[', and the rest is cut with SubstringBeforeLast
                // at ']'. A header returns no pair, so the loop reads on.
                Section = line.Substring(1).SubstringBeforeLast("]", StringComparison.CurrentCulture);
            }

            // Splits at the first '=' only, so "path = a=b" gives Name "path" and Value "a=b".
            var chunks = line.Split(splitChars, 2);

            Name = chunks[0].Trim();
            // A line without '=' has only one chunk and gets an empty value.
            Value = chunks.Length > 1 ? chunks[1].Trim() : string.Empty;

            return true;
        }

        private static readonly char[] splitChars = { '=' };

        public IniReader(string fileName)
        {
            reader = new StreamReader(fileName);
        }

        public IniReader(string fileName, Encoding encoding)
        {
            reader = new StreamReader(fileName, encoding);
        }

        public void Dispose()
        {
            reader.Dispose();
        }
    }
}
