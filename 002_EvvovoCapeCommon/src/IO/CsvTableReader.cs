/*
 * Presents a CsvReader as a forward-only IDataReader in which every field is a string. The
 * constructor consumes the first line as column headers, and each Read replaces the current row
 * with the next line's terms. The typed getters parse the stored string with the format provider
 * given at construction, and the encoding is used only by GetBytes. A row may hold fewer or more
 * terms than there are headers: FieldCount follows the headers, while lookups by index follow the
 * row.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;

namespace Evvovo.Cape.Common.IO
{
    public sealed class CsvTableReader : IDataReader
    {
        public IReadOnlyList<string> ColumnHeaders
        {
            get { return columnHeaders; }
        }

        public IReadOnlyList<string> Values
        {
            get { return values; }
        }

        #region Private members

        private readonly CsvReader inner;
        private readonly string[] columnHeaders;
        private readonly List<string> values;
        private readonly System.Text.Encoding encoding;
        private readonly IFormatProvider formatProvider;

        #endregion

        #region IDataReader members

        int IDataReader.Depth
        {
            // A single flat table with no nesting.
            get { return 1; }
        }

        public bool IsClosed { get; private set; }

        int IDataReader.RecordsAffected
        {
            // -1 is the IDataReader value for a reader that changes no rows.
            get { return -1; }
        }

        public int FieldCount
        {
            // Counts the headers, not the terms of the current row, so the value stays the same
            // after every Read.
            get { return columnHeaders.Length; }
        }

        public object this[string name]
        {
            get { return GetString(name); }
        }

        public object this[int i]
        {
            get { return GetString(i); }
        }

        #endregion

        #region Construction

        public CsvTableReader(string fileName, System.Text.Encoding encoding, IFormatProvider formatProvider, char separator = ',', int bufferSize = 4000)
            : this(new CsvReader(fileName, encoding, separator, bufferSize), encoding, formatProvider)
        { 
        }

        public CsvTableReader(CsvReader reader)
            : this(reader, System.Text.Encoding.UTF8, System.Globalization.CultureInfo.InvariantCulture)
        { 
        }

        public CsvTableReader(CsvReader reader, System.Text.Encoding encoding, IFormatProvider formatProvider)
        {
            if (reader == null)
                throw new ArgumentNullException("reader");

            inner = reader;
            this.encoding = encoding;
            this.formatProvider = formatProvider;

            // Reading the headers moves the CsvReader past the first line, so Read starts at the
            // first data line. Empty input yields no terms and makes the next check throw.
            columnHeaders = inner.ReadLine().ToArray();

            if (ColumnHeaders.Count == 0)
                throw new ArgumentException("Failed to read any column headers.", "reader");

            // The capacity is only a starting size; the list holds however many terms each line
            // has.
            values = new List<string>(ColumnHeaders.Count);
        }

        #endregion

        #region IDataReader methods

        public bool Read()
        {
            // The previous row is dropped before reading. At end of input CsvReader.ReadLine
            // yields no terms, so a Count of 0 returns false. An empty line before that yields one
            // empty term and still counts as a row.
            values.Clear();
            values.AddRange(inner.ReadLine());
            return values.Count > 0;
        }

        public string GetString(int i)
        {
            // An index at or past the end of the current row, as in a line with fewer terms than
            // headers, gives null. A negative index reaches the list indexer and throws.
            if (i >= values.Count)
                return null;

            return values[i];
        }

        public string GetString(string columnName)
        {
            // The header match is exact and case-sensitive, and the first of two equal headers
            // wins. Unlike GetOrdinal, a missing name throws here.
            int index = Array.IndexOf(columnHeaders, columnName);
            if (index == -1)
                throw new ArgumentException("Column not found.", "columnName");

            return GetString(index);
        }

        public void Close()
        {
            Dispose();
        }

        /// <summary>
        /// Disposing closes the underlying CsvReader and its file; Close goes through here too.
        /// </summary>
        public void Dispose()
        {
            inner.Dispose();
            IsClosed = true;
        }

        DataTable IDataReader.GetSchemaTable()
        {
            throw new NotSupportedException();
        }

        bool IDataReader.NextResult()
        {
            return false;
        }

        #endregion

        #region IDataRecord methods

        /// <summary>
        /// Gets the name for the field to find.
        /// </summary>
        public string GetName(int i)
        {
            // Reads the header array directly, so an index outside the headers throws.
            return columnHeaders[i];
        }

        /// <summary>
        /// Gets the data type information for the specified field. We always return "String".
        /// </summary>
        public string GetDataTypeName(int i)
        {
            return "String";
        }

        /// <summary>
        /// Returns typeof(string).
        /// </summary>
        public Type GetFieldType(int i)
        {
            return typeof(string);
        }

        /// <summary>
        /// Return the value of the specified field.
        /// </summary>
        public int GetValues(object[] values)
        {
            if (values == null)
                return 0;

            // Copies at most FieldCount values. With 3 headers and an array of 5, slots 0 to 2 are
            // filled, the rest keep their contents, and 3 is returned.
            int count = Math.Min(FieldCount, values.Length);
            for (int i = 0; i < count; i++)
                values[i] = GetValue(i);

            return count;
        }

        /// <summary>
        /// Gets the column index, given the name of the column.
        /// </summary>
        public int GetOrdinal(string name)
        {
            // Returns -1 for an unknown name instead of throwing.
            return Array.IndexOf(columnHeaders, name);
        }

        /// <summary>
        /// Gets the value of the specified column as a Boolean.
        /// </summary>
        public bool GetBoolean(int i)
        {
            // bool.Parse takes no format provider. It accepts "True" or "False" in any letter
            // case, with surrounding white space.
            return bool.Parse(GetString(i));
        }

        /// <summary>
        /// Gets the value of the specified column as a byte.
        /// </summary>
        public byte GetByte(int i)
        {
            return byte.Parse(GetString(i), formatProvider);
        }

        /// <summary>
        /// Reads a stream of bytes from the specified column offset into the buffer an array starting at the given buffer offset.
        /// </summary>
        public long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
        {
            // The whole field is encoded on each call, and the returned count is the full encoded
            // length, not the number of bytes copied. For "abc" in UTF-8 that count is 3.
            byte[] data = encoding.GetBytes(GetString(i));
            Array.Copy(data, fieldOffset, buffer, bufferoffset, length);
            return data.Length;
        }

        /// <summary>
        /// Gets the value of the specified column as a single character.
        /// </summary>
        public char GetChar(int i)
        { 
            return char.Parse(GetString(i));
        }

        /// <summary>
        /// Reads a stream of characters from the specified column offset into the buffer as an array starting at the given buffer offset.
        /// </summary>
        public long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
        {
            // As in GetBytes, the full field is converted on each call and its total length in
            // characters is returned.
            char[] data = GetString(i).ToCharArray();
            Array.Copy(data, fieldoffset, buffer, bufferoffset, length);
            return data.Length;
        }

        public object GetValue(int i)
        {
            return GetString(i);
        }

        [Obsolete("Use GetString() instead.")]
        public string GetValue(string columnName)
        {
            return GetString(GetOrdinal(columnName));
        }

        public Guid GetGuid(int i)
        {
            return Guid.Parse(GetString(i));
        }

        public short GetInt16(int i)
        {
            return short.Parse(GetString(i), formatProvider);
        }

        public int GetInt32(int i)
        {
            return int.Parse(GetString(i), formatProvider);
        }

        public long GetInt64(int i)
        {
            return long.Parse(GetString(i), formatProvider);
        }

        public float GetFloat(int i)
        {
            return float.Parse(GetString(i), formatProvider);
        }

        public double GetDouble(int i)
        {
            return double.Parse(GetString(i), formatProvider);
        }

        public decimal GetDecimal(int i)
        {
            return decimal.Parse(GetString(i), formatProvider);
        }

        public DateTime GetDateTime(int i)
        {
            // The order of day and month and the separators follow the format provider's culture.
            return DateTime.Parse(GetString(i), formatProvider);
        }

        IDataReader IDataRecord.GetData(int i)
        { 
            return null;
        }

        bool IDataRecord.IsDBNull(int i)
        {
            // Fields are never reported as database null; a missing field shows up as a null
            // string from GetString instead.
            return false;
        }

        #endregion
    }
}
