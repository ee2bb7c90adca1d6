/*
 * Holds MIME type strings for the two HTML form encodings, multipart and URL-encoded.
 */
namespace Evvovo.Cape.Common.Net
{
    public static class ContentType
    {
        public const string MultiPartForm = "multipart/form-data";

        public const string Form = "application/x-www-form-urlencoded";
    } // static class ContentType
} // namespace Evvovo.Cape.Common.Net
