namespace Evvovo.Cape.Common.Interop
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Values are single bits so they combine with bitwise OR; the composite members below are such
    /// unions.
    /// </summary>
    [Flags()]
    public enum ClassContexts
    {
        /// <summary>Used to indicate that the context doesn't matter.</summary>
        Default = 0,

        /// <summary>The code that creates and manages objects of this class is a DLL that runs in the same process as the caller of the function specifying the class context.</summary>
        InProcessServer = 1,

        /// <summary>
        /// Indicates a handler DLL runs in the client process, and an out-of-process implementation -- part of the proxy -- runs in the server executable.
        /// Marshaling applies, and communication between the handler and the server exists in addition to communication between the handler and the client.
        /// </summary>
        InProcessHandler = 2,

        /// <summary>The EXE code that creates and manages objects of this class is running on same machine but is loaded in a separate process space.</summary>
        LocalServer = 4,

        /// <summary>16bit functionality.</summary>
        [Obsolete("16bit functionality.")]
        InProcessServer16 = 8,

        /// <summary>A remote machine context.</summary>
        RemoteServer = 16,

        /// <summary>16bit functionality.</summary>
        [Obsolete("16bit functionality.")]
        InProcessHandler16 = 32,

        /// <summary>
        /// Reserved bits stay declared so no other member reuses them, and are hidden from
        /// IntelliSense.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        Reserved1 = 64,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Reserved2 = 128,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Reserved3 = 256,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Reserved4 = 512,

        /// <summary>
        /// Values from here up keep the numeric bit positions a native class context expects, so
        /// they must not be renumbered.
        /// </summary>
        NoCodeDownload = 1024,

        // reserved
        [EditorBrowsable(EditorBrowsableState.Never)]
        Reserved5 = 2048,

        NoCustomMarshal = 4096,

        EnableCodeDownload = 8192,

        NoFailureLog = 16384,

        DisableActivateAsActivator = 32768,

        EnableActivateAsActivator = 65536,

        FromDefaultContext = 131072,

        /// <summary>
        /// Asks for a 32-bit server process; pairing it with Activate64BitServer sets two opposing
        /// choices at once.
        /// </summary>
        Activate32BitServer = 262144,

        Activate64BitServer = 524288,

        /// <summary>The code that creates and manages objects of this class can be InProcessServer or InProcessHandler. Short form for InProcessServer | InProcessHandler, does not include remote.</summary>
        InProcess = InProcessServer | InProcessHandler,

        /// <summary>The code that creates and manages objects of this class can be LocalServer(out of process), RemoteServer or InProcessServer(in process). Short form for InProcessServer | LocalServer | RemoteServer, does not include InProcessHandler(must load code to do anything).</summary>
        Server = InProcessServer | LocalServer | RemoteServer,

        /// <summary>Basically every context is okay.</summary>
        All = Server | InProcess
    } // enum ClassContexts
} // namespace Evvovo.Cape.Common.Interop
