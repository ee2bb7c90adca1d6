/*
 * Lists standard COM HRESULT failure codes as unsigned values. It is marked obsolete, and each
 * code here also appears in HResult, partly under a different name.
 */
namespace Evvovo.Cape.Common.Interop
{
    using System;

    [Obsolete("Use values in HResult instead.")]
    public enum ComErrorCode: uint
    {
        Unexpected = 0x8000FFFF,
        NotImplemented = 0x80004001,
        OutOfMemory = 0x8007000E,
        InvalidArgument = 0x80070057,
        NoSuchInterface = 0x80004002,
        InvalidPointer = 0x80004003,
        InvalidHandle = 0x80070006,
        OperationAborted = 0x80004004,
        UnspecifiedError = 0x80004005,
        AccessDenied = 0x80070005,
        ApplicationExiting = 0x8000001A,
        OperationNotSupported = 0x80004021,
    }
}
