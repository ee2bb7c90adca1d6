/*
 * Holds HTTP response header names as constants, so lookups need not repeat literal strings.
 */
namespace Evvovo.Cape.Common.Net
{
    public static class ResponseHeaders
    {
        public const string ContentDisposition = "Content-Disposition";
        public const string Location = "Location";
    } // static class ResponseHeaders
} // namespace Evvovo.Cape.Common.Net
