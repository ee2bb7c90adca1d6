/*
 * Tests the IO helpers against in-memory text or files in a temporary directory: CSV reading,
 * writing and table access, INI reading, command-line argument building, terminated string reads,
 * and file and directory utilities. xUnit creates a new instance for each fact, so each fact gets
 * its own directory, created in the constructor and deleted recursively in Dispose.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using Evvovo.Cape.Common.IO;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    public class IOTest : IDisposable
    {
        /// <summary>
        /// A GUID in "N" format makes the folder name unique per instance, so facts never see each
        /// other's files.
        /// </summary>
        private readonly string dir = Path.Combine(Path.GetTempPath(), "cape-io-" + Guid.NewGuid().ToString("N"));

        public IOTest()
        {
            Directory.CreateDirectory(dir);
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        private string WriteFile(string name, string content)
        {
            var path = Path.Combine(dir, name);
            File.WriteAllText(path, content);
            return path;
        }

        [Fact]
        public void CsvReader_ReadsTermsWithQuotedSeparatorsAndLineBreaks()
        {
            // Inside quotes, a doubled quote is one literal quote, and a separator or line break
            // stays in the term. CRLF ends the first record. An empty quoted term gives "", and a
            // quoted doubled quote gives a single quote.
            using (var reader = new CsvReader(new StringReader("a,\"b,\"\"c\"\"\",\"x\ny\"\r\nlast,\"\",\"\"\"\""), ',', 4))
            {
                Assert.Equal(new[] { "a", "b,\"c\"", "x\ny" }, reader.ReadLine().ToArray());
                Assert.Equal(new[] { "last", "", "\"" }, reader.ReadLine().ToArray());
                Assert.Equal(CsvReader.ReadResult.EndOfStream, reader.Read());
            }
        }

        [Fact]
        public void CsvReader_ForExcelSplitsOnSemicolonsAndSkipsLines()
        {
            // ForExcel splits on semicolons, so "2,5" stays one term. The quoted line break keeps
            // the first record going onto the second line, and SkipLine passes over that whole
            // record; with no record left, SkipLine returns false.
            var path = WriteFile("excel.csv", "skip;\"me;\nstill\"\n1;2,5\n");
            using (var reader = CsvReader.ForExcel(path))
            {
                Assert.True(reader.SkipLine());
                Assert.Equal(new[] { "1", "2,5" }, reader.ReadLine().ToArray());
                Assert.False(reader.SkipLine());
            }
        }

        [Fact]
        public void CsvTableReader_ReadsRowsByColumnNameAndStopsAtTrailingNewline()
        {
            // The first record gives the headers. The blank line reads as a row whose first column
            // is "", and the row "y" lacks Count, which reads as null. The trailing newline adds
            // no row, an unknown column name throws, and empty input has no header and is
            // rejected.
            using (var table = new CsvTableReader(new CsvReader(new StringReader("Name,Count\nx,3\n\ny\n"))))
            {
                Assert.Equal(new[] { "Name", "Count" }, table.ColumnHeaders);
                Assert.True(table.Read());
                Assert.Equal("x", table.GetString("Name"));
                Assert.Equal(3, table.GetInt32(1));
                Assert.True(table.Read());
                Assert.Equal("", table.GetString(0));
                Assert.True(table.Read());
                Assert.Null(table.GetString("Count"));
                Assert.False(table.Read());
                Assert.Throws<ArgumentException>(() => table.GetString("Missing"));
            }
            Assert.Throws<ArgumentException>(() => new CsvTableReader(new CsvReader(new StringReader(""))));
        }

        [Fact]
        public void CsvWriter_QuotesWhatNeedsItAndReadsBack()
        {
            var path = Path.Combine(dir, "out.csv");
            // Terms containing the separator or quotes get quoted, with inner quotes doubled. A
            // null writes as an empty term, Write adds a field, and NextRecord ends the line with
            // Environment.NewLine.
            using (var writer = new CsvWriter(path, ';'))
            {
                writer.WriteRecord("a;b", "say \"hi\"", null);
                writer.Write(42);
                writer.NextRecord();
            }
            Assert.Equal("\"a;b\";\"say \"\"hi\"\"\";" + Environment.NewLine + "42" + Environment.NewLine, File.ReadAllText(path));
            using (var reader = new CsvReader(path, ';'))
                Assert.Equal(new[] { "a;b", "say \"hi\"", "" }, reader.ReadLine().ToArray());
        }

        [Fact]
        public void IniReader_ReadsSectionsAndSkipsComments()
        {
            // Lines starting with ';' are comments, and text after a section's closing bracket is
            // ignored. Only the first '=' splits the name from the value, with the edges trimmed.
            // Blank lines are skipped, and a line without '=' gives that name with an empty value.
            var path = WriteFile("a.ini", "; comment\n[Main] trailing\nkey = value = more\n\n[Other]\nx=1\nbroken\n");
            using (var ini = new IniReader(path))
            {
                Assert.True(ini.Read());
                Assert.Equal(new[] { "Main", "key", "value = more" }, new[] { ini.Section, ini.Name, ini.Value });
                Assert.True(ini.Read());
                Assert.Equal(new[] { "Other", "x", "1" }, new[] { ini.Section, ini.Name, ini.Value });
                Assert.True(ini.Read());
                Assert.Equal(new[] { "Other", "broken", "" }, new[] { ini.Section, ini.Name, ini.Value });
                Assert.False(ini.Read());
            }
        }

        [Fact]
        public void ArgumentBuilder_BuildsWindowsAndUnixStyles()
        {
            // Windows style prefixes each switch with '/'. A named switch with a value writes :"3"
            // in quotes, while a char switch with a number writes :5 unquoted.
            var win = ArgumentBuilder.CreateInstance(ArgumentStyle.Windows);
            win.Append('a', 'b');
            win.Append("level", 3);
            win.Append('n', 5);
            Assert.Equal(" /a /b /level:\"3\" /n:5", win.ToString());

            // Unix style groups single-letter flags as -ab and writes long options as --name="x
            // y". A char option takes its quoted value after a space. An empty name or a newline
            // as a switch is rejected.
            var unix = ArgumentBuilder.CreateInstance(ArgumentStyle.Unix);
            unix.Append('a', 'b');
            unix.Append("name", (object)"x y");
            unix.Append('o', (object)"f");
            Assert.Equal(" -ab --name=\"x y\" -o \"f\"", unix.ToString());
            Assert.Throws<ArgumentException>(() => unix.Append(""));
            Assert.Throws<ArgumentException>(() => unix.Append('\n'));
        }

        [Fact]
        public void BinaryReader_ReadsTerminatedStrings()
        {
            // Without an argument, ReadTerminatedString stops at a NUL character or at the end of
            // the stream. A given terminator is consumed but not returned. EndOfStream becomes
            // true only once "rest" has been read.
            var bytes = Encoding.UTF8.GetBytes("one\0two--three--rest");
            using (var reader = new BinaryReader(new MemoryStream(bytes), Encoding.UTF8))
            {
                Assert.Equal("one", reader.ReadTerminatedString());
                Assert.Equal("two", reader.ReadTerminatedString("--"));
                Assert.Equal("three", reader.ReadTerminatedString("--"));
                Assert.False(reader.EndOfStream());
                Assert.Equal("rest", reader.ReadTerminatedString());
                Assert.True(reader.EndOfStream());
            }
        }

        [Fact]
        public void BinaryReader_ChecksTheMismatchingCharacterAsTheTerminatorStart()
        {
            // In "1aab", the second 'a' breaks the partial match of "ab" but is itself rechecked
            // as the start of the terminator. So "1a" is returned and the next read starts at "2".
            var bytes = Encoding.UTF8.GetBytes("1aab2|rest");
            using (var reader = new BinaryReader(new MemoryStream(bytes), Encoding.UTF8))
            {
                Assert.Equal("1a", reader.ReadTerminatedString("ab"));
                Assert.Equal("2", reader.ReadTerminatedString("|"));
            }
        }

        [Fact]
        public void FileAndDirectoryHousekeeping()
        {
            var source = Directory.CreateDirectory(Path.Combine(dir, "src"));
            var sub = source.CreateSubdirectory("sub");
            var file = WriteFile(Path.Combine("src", "a.txt"), "a");
            File.WriteAllText(Path.Combine(sub.FullName, "b.log"), "b");

            var target = Path.Combine(dir, "dst");
            // CopyContentTo copies the whole subtree into dst, including sub/b.log.
            source.CopyContentTo(target, true);
            Assert.True(File.Exists(Path.Combine(target, "sub", "b.log")));
            // EnumerateFiles returns files matching any of the given patterns. With AllDirectories
            // it finds both a.txt at the top and sub/b.log.
            Assert.Equal(new[] { "a.txt" }, DirectoryUtils.EnumerateFiles(target, "*.txt", "*.none").Select(Path.GetFileName).ToArray());
            Assert.Equal(2, DirectoryUtils.EnumerateFiles(target, SearchOption.AllDirectories, "*.txt", "*.log").Count());

            var copy = new FileInfo(file).CopyToDirectory(sub);
            Assert.Equal(Path.Combine(sub.FullName, "a.txt"), copy.FullName);
            Assert.Throws<IOException>(() => new FileInfo(file).CopyToDirectory(sub.FullName));

            // MoveOverwrite replaces the existing target, so the copy now holds b.log's content.
            FileUtils.MoveOverwrite(Path.Combine(sub.FullName, "b.log"), copy.FullName);
            Assert.Equal("b", File.ReadAllText(copy.FullName));
            // dst already holds a.txt, so this move succeeds only because of the overwrite flag;
            // it leaves no file at the source.
            FileUtils.MoveToDirectory(file, target, true);
            Assert.False(File.Exists(file));
            FileUtils.CreateEmpty(file);
            Assert.Equal(0, new FileInfo(file).Length);

            // DeleteContent empties dst but leaves the directory itself, which can still be
            // enumerated.
            new DirectoryInfo(target).DeleteContent(true);
            Assert.Empty(Directory.EnumerateFileSystemEntries(target));
            // GetExistingDir walks up from a path that doesn't exist to its nearest existing
            // ancestor, here the test directory.
            Assert.Equal(dir, new DirectoryInfo(Path.Combine(dir, "x", "y")).GetExistingDir().FullName);
        }
    }
}
