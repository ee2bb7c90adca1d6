/*
 * Opens a spreadsheet workbook through an OLE DB connection that stays open from construction
 * until Dispose, lists its sheets and returns a data reader over a whole sheet. Readers from
 * ReadSheet run on that shared connection, so they must be read before this object is disposed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using IDataReader = System.Data.IDataReader;

namespace Evvovo.Cape.Common.IO
{
    public sealed class ExcelReader : IDisposable
    {
        private readonly OleDbConnection connection;

        public ExcelReader(string fileName, bool hasColumnHeaders = true)
        {
            // HDR tells the provider whether the first row holds column names, and Mode=Read opens
            // the workbook for reading only.
            string connectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=\"" + 
                fileName + "\";Mode=Read;Extended Properties=\"Excel 12.0;HDR=" +
                (hasColumnHeaders ? "Yes" : "No") + ";IMEX=1\"";

            connection = new OleDbConnection(connectionString);
            connection.Open();
        }

        public IEnumerable<string> GetSheetNames()
        {
            using (DataTable sheets = connection.GetSchema("Tables"))
                foreach (DataRow row in sheets.Rows)
                {
                    string name = (string) row["TABLE_NAME"];
                    // Schema tables whose names end in $, or in $' when the name is quoted, are
                    // taken as sheets; all other table entries are skipped.
                    if (name.EndsWith("$", StringComparison.Ordinal) || name.EndsWith("$'", StringComparison.Ordinal))
                        yield return name;
                }
        }

        public IDataReader ReadSheet(string name)
        {
            OleDbCommand command = connection.CreateCommand();
            command.CommandText = "select * from [" + EscapeName(name) + "]";

            OleDbDataReader data = command.ExecuteReader();
            command.Dispose(); // safe, only the command is disposed, not the data.
            return data;
        }

        private static string EscapeName(string name)
        {
            // Doubling ']' keeps a bracket inside a sheet name from ending the bracketed
            // identifier in the query early.
            return name == null ? null : name.Replace("]", "]]");
        }

        public void Dispose()
        {
            connection.Dispose();
        }
    }
}
