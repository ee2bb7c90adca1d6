' Installs a COM message filter for the calling thread. The filter accepts every incoming call and
' waits with default processing while messages are pending. When an outgoing call is rejected with
' retry-later, it asks COM to retry; on any other rejection it cancels. Revoking passes Nothing,
' which removes the filter.
Option Explicit On
Option Strict On
Option Infer On

Namespace Interop
	Public Class OleMessageFilter
		Implements IOleMessageFilter

		Private Sub New() 'Prevents initialization outside Register/Revoke.
		End Sub

		Public Shared Function RegisterMessageFilter() As Boolean
			Dim filt As New OleMessageFilter()
			' The previous filter is not captured, and 0 means the registration succeeded.
			Return NativeMethods.CoRegisterMessageFilter(filt, Nothing) = 0
		End Function

		Public Shared Function RevokeMessageFilter() As Boolean
			Return NativeMethods.CoRegisterMessageFilter(Nothing, Nothing) = 0
		End Function

		Public Function HandleInComingCall(dwCallType As Integer, hTaskCaller As IntPtr, dwTickCount As Integer, lpInterfaceInfo As IntPtr) As Integer Implements IOleMessageFilter.HandleInComingCall
			' 0 equals SERVERCALL_ISHANDLED, so every incoming call is accepted.
			Return 0
		End Function

		Public Function MessagePending(hTaskCallee As IntPtr, dwTickCount As Integer, dwPendingType As Integer) As Integer Implements IOleMessageFilter.MessagePending
			Return CInt(OlePendingMessage.PENDINGMSG_WAITDEFPROCESS)
		End Function

		Public Function RetryRejectedCall(hTaskCallee As IntPtr, dwTickCount As Integer, dwRejectType As Integer) As Integer Implements IOleMessageFilter.RetryRejectedCall
			If dwRejectType = CInt(OleServerCall.SERVERCALL_RETRYLATER) Then
				' A value from 0 to 99 tells COM to retry at once, so this call is retried until
				' it stops being rejected.
				Return 99
			End If

			' -1 cancels the call, and the outgoing COM call then fails.
			Return -1
		End Function

		Private Enum OleServerCall
			SERVERCALL_ISHANDLED = 0
			SERVERCALL_REJECTED = 1
			SERVERCALL_RETRYLATER = 2
		End Enum

		Private Enum OlePendingMessage
			PENDINGMSG_CANCELCALL = 0
			PENDINGMSG_WAITNOPROCESS = 1
			PENDINGMSG_WAITDEFPROCESS = 2
		End Enum
	End Class
End Namespace
