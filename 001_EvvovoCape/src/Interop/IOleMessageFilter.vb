Imports System.Runtime.InteropServices

Namespace Interop
''' <summary>
''' The method order defines the COM vtable layout. Reordering or inserting members breaks calls
''' made through this interface.
''' </summary>
<ComImport, Guid("00000016-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IOleMessageFilter
    ' These are called by OLE when some event occurs. These
    ' events are either we are doing a synchronous call on a
    ' remote object running on STA, or vice versa, or if any
    ' out-of-context COM operations are under process.
    <PreserveSig>
    Function HandleInComingCall(dwCallType As Integer, hTaskCaller As IntPtr, dwTickCount As Integer, lpInterfaceInfo As IntPtr) As Integer
    ''' <summary>
    ''' PreserveSig returns the raw integer result rather than turning failure codes into
    ''' exceptions.
    ''' </summary>
    <PreserveSig>
    Function RetryRejectedCall(hTaskCallee As IntPtr, dwTickCount As Integer, dwRejectType As Integer) As Integer
    <PreserveSig>
    Function MessagePending(hTaskCallee As IntPtr, dwTickCount As Integer, dwPendingType As Integer) As Integer
End Interface
End Namespace
