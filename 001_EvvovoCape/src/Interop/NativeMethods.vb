' Declares the ole32 CoRegisterMessageFilter call, used by OleMessageFilter to install or remove a
' thread's message filter. A return value of 0 means success.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.InteropServices

Namespace Interop
	Friend NotInheritable Class NativeMethods
		<DllImport("ole32.dll", EntryPoint:="CoRegisterMessageFilter")>
		Public Shared Function CoRegisterMessageFilter(filt As IOleMessageFilter, oldfilt As IOleMessageFilter()) As Integer
		End Function

		Private Sub New()
		End Sub
	End Class
End Namespace
