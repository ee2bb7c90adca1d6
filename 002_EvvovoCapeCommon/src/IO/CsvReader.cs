using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Linq;
using CsvFileReader = System.IO.StreamReader;

namespace Evvovo.Cape.Common.IO
{
    /// <summary>
    /// Streaming delimited-text tokenizer: returns one term per Read() call, with quotes doubled to
    /// escape them and separators or line feeds inside quotes kept as data.
    /// </summary>
    public sealed class CsvReader : IDisposable
    {
        public enum ReadResult { Term, EndOfLine, EndOfStream }

        private readonly TextReader reader;
        private readonly char[] buffer;
        private readonly char separator;

        /// <summary>
        /// Counts characters, not bytes, held in the buffer after the last ReadBlock.
        /// </summary>
        private int bytesRead;

        /// <summary>
        /// isCurrentQuote means a quote was just seen and its meaning depends on the next
        /// character: another quote is a literal, anything else toggles quoted mode.
        /// </summary>
        private bool isCurrentQuote, isQuotedMode, isFinished, isNewLine;

        /// <summary>
        /// True until the first term of a line has been read.
        /// </summary>
        private bool isLineStart = true;

        public CsvReader(string fileName, char separator = ',', int bufferSize = 4000)
            : this(fileName, Encoding.Default, separator, bufferSize)
        { 
        }

        /// <summary>
        /// FileShare.ReadWrite allows reading a file that another process still has open for
        /// writing.
        /// </summary>
        public CsvReader(string fileName, Encoding encoding, char separator = ',', int bufferSize = 4000)
            : this(new CsvFileReader(new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), encoding),
                   separator, bufferSize)
        { 
        }

        private readonly StringBuilder currentTerm = new StringBuilder();
        private int currentBufferPos = -1;

        public CsvReader(TextReader reader, char separator = ',', int bufferSize = 4000)
        {
            if (reader == null)
                throw new ArgumentNullException("reader");

            // These characters would clash with quoting and line detection.
            if (separator == '\"' || separator == '\r' || separator == '\n')
                throw new ArgumentException("Invalid separator character.", "separator");

            this.separator = separator;
            this.reader = reader;
            buffer = new char[bufferSize];
        }

        /// <summary>
        /// Uses ';' because spreadsheet exports on many locales separate with semicolons.
        /// </summary>
        public static CsvReader ForExcel(string fileName, int bufferSize = 4000)
        {
            return new CsvReader(fileName, Encoding.Default, ';', bufferSize);
        }

        public string CurrentTerm
        {
            get { return currentTerm.ToString(); }
        }

        private bool ReadMore()
        {
            bytesRead = reader.ReadBlock(buffer, 0, buffer.Length);
            
            currentBufferPos = -1;

            return bytesRead > 0;
        }

        /// <summary>
        /// Returns true after consuming a line feed outside quotes, false when input ends first.
        /// </summary>
        public bool SkipLine()
        {
            char? current;
            while ((current = ContinueReading()).HasValue)
            {
                if (isCurrentQuote)
                {
                    if (current.Value != '\"')
                        isQuotedMode = !isQuotedMode;

                    isCurrentQuote = false;
                }
                else if (current.Value == '\"')
                {
                    isCurrentQuote = true;
                }

                // Checked after the quote handling too: a line feed right behind a closing quote
                // ends the line.
                if (!isQuotedMode && current.Value == '\n')
                {
                    return true;
                }
            }

            return false;
        }

        private char? ContinueReading()
        {
            // Loads the next block only once every buffered character has been consumed.
            if (currentBufferPos < bytesRead - 1 || ReadMore())
            {
                currentBufferPos++;
                return buffer[currentBufferPos];
            }

            return null;
        }

        public ReadResult Read()
        {
            currentTerm.Clear();

            if (isFinished)
                return ReadResult.EndOfStream;

            // A line feed ends the current term first; the following call then reports EndOfLine
            // on its own.
            if (isNewLine)
            {
                isNewLine = false;
                isLineStart = true;
                return ReadResult.EndOfLine;
            }

            bool lineStart = isLineStart, anyRead = false;
            isLineStart = false;
            do
            {
                for (char? nullc = ContinueReading(); nullc != null; nullc = ContinueReading())
                {
                    char c = nullc.Value;
                    anyRead = true;

                    if (c == '\"')
                    {
                        if (isCurrentQuote)
                        {
                            // Second of a doubled quote: the quote falls through and is added as
                            // literal text.
                            isCurrentQuote = false; //unescape quote.
                        }
                        else if (!isQuotedMode)
                        {
                            // Outside quotes a quote opens a quoted section, so "" is an empty
                            // quoted value.
                            isQuotedMode = true;
                            continue;
                        }
                        else
                        {
                            //don't add quote (is escape character).
                            isCurrentQuote = true;
                            continue; //don't check for separator.
                        }
                    }
                    else if (isCurrentQuote)
                    {
                        // A lone quote inside quotes followed by another character closes the
                        // quoted section.
                        isQuotedMode = !isQuotedMode; //toggle quoted mode.
                        isCurrentQuote = false;
                    }
                    
                    if (c == separator)
                    {
                        if (isQuotedMode) //in quoted mode, add to buffer.
                            currentTerm.Append(separator);
                        else
                            return ReadResult.Term; //not quoted, term is finished.
                    }
                    else if (c == '\r')
                    {
                        // ignore (necessary in case of \r\n line endings)
                    }
                    else if (c == '\n')
                    {
                        if (isQuotedMode) //in quoted mode, add to buffer.
                            currentTerm.Append(c);
                        else
                        {
                            isNewLine = true;
                            return ReadResult.Term; //not quoted, term and line are finished.
                        }
                    }
                    else //not end, add to buffer.
                    {
                        currentTerm.Append(c);
                    }
                }
            }
            while (ReadMore());

            // The last term before end of input is returned as Term; only the next call yields
            // EndOfStream. Input that ends right after a line feed has no further line.
            isFinished = true;

            return (lineStart && !anyRead) ? ReadResult.EndOfStream : ReadResult.Term;
        }

        /// <summary>
        /// Yields the terms of one line; after the last line the sequence is empty, which callers
        /// use as end of data.
        /// </summary>
        public IEnumerable<string> ReadLine()
        {
            while (Read() == ReadResult.Term)
                yield return CurrentTerm;
        }

        public void Close()
        {
            reader.Close();
        }

        public void Dispose()
        {
            reader.Dispose();
        }
    }
}
