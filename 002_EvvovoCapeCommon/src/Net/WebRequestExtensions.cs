using System;
using System.IO;
using System.Net;
using System.Text;

namespace Evvovo.Cape.Common.Net
{
    /// <summary>
    /// Extensions for the <see cref="WebRequest"/> class.
    /// </summary>
    public static class WebRequestExtensions
    {
        /// <summary>
        /// Writes a sequence of bytes as <b>POST</b> request.
        /// </summary>
        /// <param name="request">The <see cref="WebRequest"/> instance to extend.</param>
        /// <param name="data">The data to send with the request.</param>
        /// <exception cref="ArgumentNullException"><paramref name="request"/> or
        /// <paramref name="data"/> is <c>null</c>.</exception>
        public static void WriteRequestData(this WebRequest request, byte[] data)
        {
            if (request == null)
            {
                throw new ArgumentNullException("request");
            }
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            request.ContentLength = data.Length;
            using (Stream ds = request.GetRequestStream())
            {
                ds.Write(data, 0, data.Length);
            }
        }

        /// <summary>
        /// Writes the string as <b>POST</b> request with as form-data encoded in UTF-8.
        /// </summary>
        /// <param name="request">The <see cref="WebRequest"/> instance to extend.</param>
        /// <param name="data">The (already URL-encoded) data to send along the
        /// request.</param>
        /// <exception cref="ArgumentNullException"><paramref name="request"/> or
        /// <paramref name="data"/> is <c>null</c>.</exception>
        public static void WriteRequestData(this WebRequest request, string data)
        {
            if (data == null)
            {
                throw new ArgumentNullException("data");
            }

            byte[] bytes = Encoding.UTF8.GetBytes(data);
            WriteRequestData(request, bytes);
        }
    }
}
