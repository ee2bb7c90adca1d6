/*
 * Writes delimited text one field at a time. Every Write call first emits the separator unless the
 * field is the first of its record, and NextRecord ends the line and resets that state. Fields
 * must therefore be written in order, and each record closed with NextRecord or WriteRecord. Only
 * the string and object overloads pass through EscapeValue; the numeric, character, buffer and
 * format overloads write their text as the writer formats it, without quoting.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Evvovo.Cape.Common.Util;
using CsvFileWriter = System.IO.StreamWriter;

namespace Evvovo.Cape.Common.IO
{
    public sealed class CsvWriter : IDisposable
    {
        private readonly StreamWriter writer;
        private readonly char separator;
        /// <summary>
        /// True until the first field of the current record has been written; WriteSeparator uses
        /// it to decide whether to emit a separator.
        /// </summary>
        private bool isFirstField = true;

        public CsvWriter(string fileName, char separator = ',', bool append = false)
        {
            // Quote and line-break characters are refused as separators because they already mark
            // quoting and record ends in the written text.
            if (separator == '\"' || separator == '\r' || separator == '\n')
                throw new ArgumentException("Invalid separator character.", "separator");

            this.separator = separator;
            // With append true, an existing file is extended; otherwise it is replaced.
            writer = new CsvFileWriter(fileName, append);
        }

        public CsvWriter(string fileName, Encoding encoding, char separator = ',', bool append = false)
        {
            if (separator == '\"' || separator == '\r' || separator == '\n')
                throw new ArgumentException("Invalid separator character.", "separator");

            this.separator = separator;
            writer = new CsvFileWriter(fileName, append, encoding);
        }

        private void WriteSeparator()
        {
            if (!isFirstField)
                writer.Write(separator);
            else
                isFirstField = false;
        }

        public void WriteRecord(params string[] values)
        {
            // The cast selects the IEnumerable overload. Without it, the call would bind to this
            // params overload again and recurse.
            WriteRecord((IEnumerable<string>)values);
        }

        public void WriteRecord(IEnumerable<string> values)
        {
            // A null sequence writes no fields but still ends the record, producing an empty line.
            if (values != null)
                foreach (var value in values)
                    Write(value);

            NextRecord();
        }

        public void NextRecord()
        {
            writer.WriteLine();
            isFirstField = true;
        }

        private string EscapeValue(string value)
        {
            // A null value stays null, which the writer writes as nothing, leaving an empty field.
            if (value == null)
                return null;

            // Values that ContainsAny reports as holding the separator, a line feed or a quote are
            // wrapped in quotes, with inner quotes doubled. With ',' as the separator, a,"b"
            // becomes "a,""b""".
            if (value.ContainsAny(separator, '\n', '\"'))
                value = "\"" + value.Replace("\"", "\"\"") + "\"";

            return value;
        }

        #region CLR String.Any Overloads

        public void Write(string value)
        {
            WriteSeparator();
            writer.Write(EscapeValue(value));
        }

        public void Write(bool value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(int value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(long value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(char value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(char[] buffer)
        {
            WriteSeparator();
            writer.Write(buffer);
        }

        public void Write(char[] buffer, int index, int count)
        {
            WriteSeparator();
            writer.Write(buffer, index, count);
        }

        public void Write(decimal value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(float value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(double value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(object value)
        {
            WriteSeparator();
            // A null object becomes an empty field; any other object is escaped through its
            // ToString text.
            writer.Write(EscapeValue(value != null ? value.ToString() : null));
        }

        public void Write(uint value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(ulong value)
        {
            WriteSeparator();
            writer.Write(value);
        }

        public void Write(string format, params object[] arg)
        {
            WriteSeparator();
            // The formatted text is not escaped, so it must not contain the separator, a quote or
            // a line feed if the field is to stay intact.
            writer.Write(format, arg);
        }

        #endregion

        public void Close()
        {
            writer.Close();
        }

        public void Dispose()
        {
            writer.Dispose();
        }
    }
}
