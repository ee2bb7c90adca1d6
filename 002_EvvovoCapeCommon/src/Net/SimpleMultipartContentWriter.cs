using System;
using System.IO;

namespace Evvovo.Cape.Common.Net
{
    /// <summary>
    /// Writes simplified POST requests accoring to RFC2046.
    /// </summary>
    /// <example>
    /// See the <see cref="NetUtils.EscapeUri(string,bool)"/> method for an example.
    /// </example>
    public sealed class SimpleMultipartContentWriter : IDisposable
    {
        private readonly StreamWriter writer;
        private bool isDisposed;

        /// <summary>
        /// Gets the value that identifies a boundary string in a multipart content
        /// element.
        /// </summary>
        public string Boundary { get; }

        /// <summary>
        /// Instantiates a new <see cref="SimpleMultipartContentWriter"/> instance.
        /// </summary>
        /// <param name="stream">The base <see cref="Stream"/> to use.</param>
        /// <param name="boundary"> The string that identifies a boundary string in a <see cref="SimpleMultipartContentWriter"/> element.</param> 
        /// <exception cref="ArgumentNullException"><paramref name="stream"/> is
        /// <c>null</c>.</exception>
        /// <exception cref="ArgumentException"><paramref name="boundary"/> is <c>null</c>,
        /// empty or consists only of white-space charactes.</exception>
        public SimpleMultipartContentWriter(Stream stream, string boundary)
        {
            if (stream == null)
            {
                throw new ArgumentNullException("stream");
            }
            if (String.IsNullOrWhiteSpace(boundary))
            {
                throw new ArgumentException("Invalid multipart boundary.", "boundary");
            }
            // The writer uses StreamWriter's UTF-8 default without a byte order mark.
            writer = new StreamWriter(stream);
            this.Boundary = boundary;
        }

        /// <summary>
        /// Writes a start boundary.
        /// </summary>
        private void WriteBoundary()
        {
            writer.Write("--");
            // WriteLine uses Environment.NewLine, which is CRLF on Windows as multipart expects.
            writer.WriteLine(Boundary);
        }

        /// <summary>
        /// Writes an end boundary.
        /// </summary>
        private void WriteEndBoundary()
        {
            writer.Write("--");
            writer.Write(Boundary);
            // The closing boundary is the boundary with "--" on both sides.
            writer.WriteLine("--");
        }

        /// <summary>
        /// Writes an arbitrary header.
        /// </summary>
        private void WriteHeader(string name, string value)
        {
            writer.Write(name);
            writer.Write(": ");
            writer.WriteLine(value);
        }

        /// <summary>
        /// Writes a form parameter as simple POST request field.
        /// </summary>
        public void WriteFormValue(string fieldName, string value)
        {
            WriteBoundary();
            WriteContentDisposition(fieldName);
            // A blank line ends the part headers; the value follows.
            writer.WriteLine();
            writer.WriteLine(value);
        }

        /// <summary>
        /// Reads the content of a supplied file and writes it as form-data.
        /// </summary>
        public void WriteFile(string fieldName, string contentType, string path)
        {
            using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read))
            {
                WriteFile(fieldName, contentType, Path.GetFileName(path), stream);
            }
        }

        /// <summary>
        /// Writes the content of stream with a supplied Content-Type as form-data.
        /// </summary>
        public void WriteFile(string fieldName, string contentType, string fileName, Stream content)
        {
            if (content == null)
            {
                throw new ArgumentNullException("content");
            }

            WriteBoundary();
            WriteContentDisposition(fieldName, fileName);
            if (contentType != null)
            {
                WriteHeader("Content-Type", contentType);
            }
            writer.WriteLine();
            // Flushing first keeps the headers ahead of the raw bytes written directly to the base
            // stream.
            writer.Flush();
            // Copies from the stream's current position to its end.
            content.CopyTo(writer.BaseStream);
            writer.WriteLine();
        }

        /// <summary>
        /// Writes a static Content-Disposition form-data multipart header.
        /// </summary>
        private void WriteContentDisposition(string fieldName, string fileName = null)
        {
            // The field name is inserted as is, without escaping quotes.
            writer.Write(String.Format("Content-Disposition: form-data; name=\"{0}\"", fieldName));
            if (fileName != null)
            {
                writer.Write(String.Format("; filename=\"{0}\"", fileName));
            }
            writer.WriteLine();
        }

        /// <summary>
        /// Gets the corresponding Http content type for a sequence of multipart-form
        /// field.
        /// </summary>
        /// <param name="boundary">The boundary to use.</param>
        /// <returns>The suited value for the Http Content-Type header.</returns>
        /// <exception cref="ArgumentException"><paramref name="boundary"/> is
        /// <c>null</c>, empty or consists only of white-space charactes.</exception>
        public static string GetContentType(string boundary)
        {
            if (String.IsNullOrWhiteSpace(boundary))
            {
                throw new ArgumentException("Invalid multipart boundary.", "boundary");
            }

            return "multipart/form-data; boundary=" + boundary;
        }

        /// <summary>
        /// Writes an end boundary and flushes and closes all streams.
        /// </summary>
        public void Dispose()
        {
            if (isDisposed)
            {
                return;
            }
            // The end boundary is written only once, and only on the first Dispose.
            WriteEndBoundary();
            // Disposing the writer closes the underlying stream as well.
            writer.Dispose();
            isDisposed = true;
        }
    }
}
