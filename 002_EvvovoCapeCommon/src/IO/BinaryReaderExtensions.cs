using System;
using System.IO;
using System.Text;

namespace Evvovo.Cape.Common.IO
{
    public static class BinaryReaderExtensions
    {
        /// <summary>
        /// Returns true if at the end of a seekable stream. 
        /// </summary>
        public static bool EndOfStream(this BinaryReader reader)
        {
            if (!reader.BaseStream.CanSeek)
                throw new ArgumentException("Only possible in seekable streams.", "reader");

            // Needs both Position and Length, which non-seekable streams cannot provide.
            return reader.BaseStream.Position >= reader.BaseStream.Length;
        }

        /// <summary>
        /// Reads a string until (and excluding) the given terminator.
        /// </summary>
        /// <remarks>
        /// If the stream ends before, the method returns whatever has been read until then.
        /// </remarks>
        public static string ReadTerminatedString(this BinaryReader reader, char terminator = '\0')
        {
            var sb = new StringBuilder();

            try
            {
                char input;
                // Running out of input is treated as a terminator: the text read so far is
                // returned instead of an exception.
                while ((input = reader.ReadChar()) != terminator)
                    sb.Append(input);
            }
            catch (EndOfStreamException)
            { 
            }

            return sb.ToString();
        }

        /// <summary>
        /// Reads a string until (and excluding) the given terminator.
        /// </summary>
        /// <remarks>
        /// If the stream ends before, the method returns whatever has been read until then.
        /// </remarks>
        public static string ReadTerminatedString(this BinaryReader reader, string terminator)
        {
            // Matches a multi-character terminator by tracking how many of its leading characters
            // have been seen.
            var sb = new StringBuilder();

            int pos = 0;

            try
            {
                while (true)
                {
                    var input = reader.ReadChar();
                    if (input == terminator[pos])
                    {
                        pos++;
                        if (pos == terminator.Length)
                            break; // End of terminator string
                    }
                    else
                    {
                        // On a mismatch the held-back prefix is written back, and the current
                        // character is checked as a new terminator start. For terminator "ab" and
                        // input "aab", the first 'a' is appended and the terminator is matched.
                        if (pos > 0) // Not end of terminator string
                        {
                            // Partial string was a false alarm, so we add it to the final string,
                            sb.Append(terminator.Substring(0, pos));
                            pos = 0;
                        }
                        if (input == terminator[0])
                            pos = 1;
                        else
                            sb.Append(input);
                    }
                }
            }
            catch (EndOfStreamException)
            {
                // In case we found the beginning of the terminator at the end but it wasn't the real one.
                if (pos > 0)
                { 
                    // A partial terminator held back at end of stream belongs to the text.
                    sb.Append(terminator.Substring(0, pos));
                }
            }

            return sb.ToString();
        }
    }
}
