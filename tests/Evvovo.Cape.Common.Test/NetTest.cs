/*
 * Checks the networking helpers: query-string and URI escaping, and reading a file name from a
 * Content-Disposition value. It then builds a multipart body in memory, compares it with the
 * expected text, and posts that text over HTTP to a loopback TCP listener. ReceiveOne runs on a
 * background task, reads raw bytes until the headers and the declared body have arrived, replies
 * with an empty 200 and returns what it read. The listener is started before the request is sent
 * and stopped in finally, so the port is freed even when an assertion fails.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Evvovo.Cape.Common.Net;
using Xunit;

namespace Evvovo.Cape.Common.Test
{
    public class NetTest
    {
        [Fact]
        public void QueryStringsAndContentDisposition()
        {
            Assert.Equal("a%20b=x%26y", NetUtils.ToQueryString("a b", "x&y"));
            // With false the value is still percent-escaped, as in the first case.
            Assert.Equal("q=x%26y", NetUtils.ToQueryString("q", "x&y", false));
            Assert.Equal("a=1&b=%C3%A4", NetUtils.ToQueryString(new[] { new KeyValuePair<string, string>("a", "1"), new KeyValuePair<string, string>("b", "ä") }, false));
            // A key made only of whitespace is rejected.
            Assert.Throws<ArgumentException>(() => NetUtils.ToQueryString(" ", "v"));
            // Each of the 70000 spaces becomes the three characters "%20", so the expected length
            // is 210000.
            Assert.Equal(new string('a', 70000).Length * 3, NetUtils.EscapeUri(new string(' ', 70000), false).Length);
            Assert.Equal("report.pdf", NetUtils.GetFileName("attachment; filename=\"report.pdf\""));
            // A null header yields null rather than an exception.
            Assert.Null(NetUtils.GetFileName(null));
        }

        [Fact]
        public async Task MultipartBodyIsPostedToALocalListener()
        {
            var body = new MemoryStream();
            using (var writer = new SimpleMultipartContentWriter(body, "XYZ"))
            {
                writer.WriteFormValue("name", "value");
                writer.WriteFile("file", "text/plain", "a.txt", new MemoryStream(Encoding.UTF8.GetBytes("content")));
            }
            // Lines are joined with Environment.NewLine, so the expected text matches the platform
            // the test runs on.
            var nl = Environment.NewLine;
            // The closing "--XYZ--" line is checked only after the using block has disposed the
            // writer.
            var expected = "--XYZ" + nl + "Content-Disposition: form-data; name=\"name\"" + nl + nl + "value" + nl
                + "--XYZ" + nl + "Content-Disposition: form-data; name=\"file\"; filename=\"a.txt\"" + nl + "Content-Type: text/plain" + nl + nl
                + "content" + nl + "--XYZ--" + nl;
            Assert.Equal(expected, Encoding.UTF8.GetString(body.ToArray()));

            // Port 0 lets the system pick a free port, which is read back from LocalEndpoint
            // below.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            try
            {
                // Accepting on the thread pool keeps the blocking GetResponse call from waiting on
                // itself.
                var received = Task.Run(() => ReceiveOne(listener));
                var request = WebRequest.Create("http://127.0.0.1:" + ((IPEndPoint)listener.LocalEndpoint).Port + "/upload");
                request.Method = "POST";
                request.ContentType = SimpleMultipartContentWriter.GetContentType("XYZ");
                request.WriteRequestData(expected);
                using (request.GetResponse())
                {
                }
                var text = await received;
                Assert.Contains("Content-Type: multipart/form-data; boundary=XYZ", text);
                // The received text is headers followed by body, so the body must be its suffix.
                Assert.EndsWith(expected, text);
            }
            finally
            {
                listener.Stop();
            }
        }

        private static string ReceiveOne(TcpListener listener)
        {
            using (var client = listener.AcceptTcpClient())
            {
                var stream = client.GetStream();
                var buffer = new MemoryStream();
                var chunk = new byte[4096];
                int contentLength = -1, headerEnd = -1;
                // Reads until the header end is known and the buffer holds header plus body, e.g.
                // a blank line ending at byte 150 with Content-Length 200 stops at 350 bytes; an
                // early close breaks out.
                while (headerEnd < 0 || buffer.Length < headerEnd + contentLength)
                {
                    int n = stream.Read(chunk, 0, chunk.Length);
                    if (n == 0)
                        break;
                    buffer.Write(chunk, 0, n);
                    var soFar = Encoding.UTF8.GetString(buffer.ToArray());
                    headerEnd = soFar.IndexOf("\r\n\r\n", StringComparison.Ordinal);
                    if (headerEnd >= 0)
                    {
                        // Adding 4 skips the blank line, so headerEnd becomes the offset where the
                        // body starts.
                        headerEnd += 4;
                        // 16 is the length of "Content-Length: ", so lengthAt points at the first
                        // digit.
                        var lengthAt = soFar.IndexOf("Content-Length: ", StringComparison.OrdinalIgnoreCase) + 16;
                        contentLength = int.Parse(soFar.Substring(lengthAt, soFar.IndexOf('\r', lengthAt) - lengthAt));
                    }
                }
                // Content-Length 0 and Connection: close let the client finish reading the
                // response at once.
                var reply = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 0\r\nConnection: close\r\n\r\n");
                stream.Write(reply, 0, reply.Length);
                return Encoding.UTF8.GetString(buffer.ToArray());
            }
        }
    }
}
