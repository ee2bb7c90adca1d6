/*
 * Names COM HRESULT values, the success codes OK and False plus common failure codes. The uint
 * base lets codes with the top bit set, such as 0x80004005, be written without a cast.
 */
namespace Evvovo.Cape.Common.Interop
{
    public enum HResult: uint
    {
        OK = 0x00000000,
        False = 0x00000001,
        NotImplemented = 0x80004001,
        NoSuchInterface = 0x80004002,
        InvalidPointer = 0x80004003,
        OperationAborted = 0x80004004,
        UnspecifiedFailure = 0x80004005,
        UnexpectedFailure = 0x8000FFFF,
        AccessDenied = 0x80070005,
        InvalidHandle = 0x80070006,
        OutOfMemory = 0x8007000E,
        InvalidArgument = 0x80070057,
        ApplicationExiting = 0x8000001A,
        NotSupported = 0x80004021,
    } // enum HResult
} // namespace Evvovo.Cape.Common.Interop
