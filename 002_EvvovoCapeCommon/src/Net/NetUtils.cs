using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.Net
{
    /// <summary>
    /// Provides utilities related to <see cref="System.Net"/> namespace.
    /// </summary>
    public static class NetUtils
    {
        // work around, because EscapeUriString does not accept larger strings (>65519 chars)
        private const int escapeUriMaxLength = 65519;

        /// <summary>
        /// Escapes a URI string in URI compliant manner. Unlike the escape methods in
        /// <see cref="Uri"/> this method does NOT escape characters that have a reserved
        /// meaning so that the URI will not be corrupted e.g. by escaping &'/'& in a
        /// servername or protocol.<br/>
        /// In general there are two distinct escaping behaviors, one meant for full URIs
        /// and one meant for URI components like filenames, path, querystring values and
        /// so on. Pass in <c>true</c> for <paramref name="isUri"/> to specify the
        /// former.
        /// </summary>
        /// <param name="value">The value to escape</param>
        /// <param name="isUri">Treat as complete URI (<c>true</c>) 
        /// or as URI part (<c>false</c>)</param>
        /// <remarks>
        /// This method replaces all reserved characters like &' '&, &':'& &'?'&, &'&'&,
        /// &'/'& and so on.
        /// </remarks>
        /// <example>
        /// <code>
        ///     using Evvovo.Cape.Common.Net;
        /// 
        ///     //...
        ///     static void Main(string[] args)
        ///     {
        ///         string[] msgs = new[] { "war to fight", "danger here", "meeting in one hour" };
        ///         string[] files = new[] { "file1.txt", "file2.txt", "file3.txt" };
        /// 
        ///         var httpRequest = (HttpWebRequest)WebRequest.Create("http://www.example.com/api/post");
        ///         httpRequest.Method = "POST";
        /// 
        ///         using (var content = new MemoryStream())
        ///         using (var writer = new SimpleMultipartContentWriter(content, "0x123456ABCD"))
        ///         {
        ///             foreach (string msg in msgs)
        ///             {
        ///                 writer.WriteFormValue("msg", msg);
        ///             }
        ///             foreach (string file in files)
        ///             {
        ///                 writer.WriteFile("file", "text/plain", file);
        ///             }
        ///             content.WriteTo(httpRequest.GetRequestStream());
        ///         }
        /// 
        ///         httpRequest.ContentType = SimpleMultipartContentWriter.GetContentType("0x123456ABCD");
        ///         //...
        ///     }
        /// </code>
        /// </example>
        public static string EscapeUri(string value, bool isUri)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }
            // Input shorter than the limit is escaped in one call.
            if (value.Length < escapeUriMaxLength)
            {
                return EscapeUriSegment(value, isUri);
            }

            StringBuilder segments = new StringBuilder(value.Length * 2);
            int pos = 0;
            while (pos < value.Length)
            {
                // Splitting at a fixed length can separate a surrogate pair across two chunks.
                int chunkLength = Math.Min(value.Length - pos, escapeUriMaxLength);
                string segment = value.Substring(pos, chunkLength);
                segments.Append(EscapeUriSegment(segment, isUri));
                // Advances by the chunk actually taken, so the last short chunk ends the loop.
                pos += segment.Length;
            }

            return segments.ToString();
        }

        private static string EscapeQueryComponent(string value, bool isUri)
        {
            return EscapeUri(value, isUri).Replace("&", "%26").Replace("=", "%3D");
        }

        private static string EscapeUriSegment(string value, bool isUri)
        {
            if (!isUri)
            {
                return Uri.EscapeDataString(value);
            }
            else
            {
                return Uri.EscapeUriString(value);
            }
        }

        /// <summary>
        /// Converts a key/value pair into an HTTP query paramater with optional
        /// escaping.
        /// </summary>
        /// <param name="name">The name of the query paramater.</param>
        /// <param name="value">The value of the query paramater.</param>
        /// <param name="isUri">Treat as complete URI (<c>true</c>) 
        /// or as URI part (<c>false</c>)</param>
        /// <returns>A URL encoded query parameter assignment, e.g.
        /// <c>"name" &lt;- "X&amp;Y!"</c> results in <c>name=X%26Y%21</c>.</returns>
        /// <exception cref="ArgumentException"><paramref name="name"/> is <c>null</c>,
        /// empty or consists only of white-space charactes.</exception>
        /// <exception cref="ArgumentNullException"><paramref name="value"/> is
        /// <c>null</c>.</exception>
        public static string ToQueryString(string name, string value, bool isUri = true)
        {
            if (String.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentException("Invalid query parameter name.", "name");
            }
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // Name and value are escaped the same way; '&' and '=' are always
            // escaped.
            return EscapeQueryComponent(name, isUri) + "=" + EscapeQueryComponent(value, isUri);
        }

        /// <summary>
        /// Converts key/value pairs into an HTTP query string with optional escaping.
        /// </summary>
        /// <param name="parameters">The paramaters to convert.</param>
        /// <param name="isUri">Treat as complete URI (<c>true</c>) 
        /// or as URI part (<c>false</c>)</param>
        /// <returns>A URL encoded query string, e.g. X=2&Y=4.</returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="parameters"/> is <c>null</c>.</exception>
        public static string ToQueryString(
            IEnumerable<KeyValuePair<string, string>> parameters, bool isUri = true)
        {
            if (parameters == null)
            {
                throw new ArgumentNullException("parameters");
            }

            // A null value throws ArgumentNullException from EscapeUri during String.Join.
            var pairs = parameters.Select(item =>
                EscapeQueryComponent(item.Key, isUri) + "=" + EscapeQueryComponent(item.Value, isUri));

            // An empty sequence gives an empty string.
            return String.Join("&", pairs);
        }

        /// <summary>
        /// Gets a filename from a supplied a <c>Content-disposition</c> header content
        /// without quotes.
        /// </summary>
        public static string GetFileName(string contentDisposition)
        {
            if (contentDisposition == null)
            {
                return null;
            }
            // Takes the text between the first two quotes, so for filename="a.txt" it gives a.txt.
            // A header without quotes is returned unchanged.
            return contentDisposition.SubstringAfter('"').SubstringBefore('"');
        }
    }
}
