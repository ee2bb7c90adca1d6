Imports System.Runtime.CompilerServices

Public Module FormExtensions
	''' <summary>
	''' Restores the form window to itself's last known state or Maximized state (intended to be used for restoration of forms to their original state from minimized state).
	''' </summary>
	<Extension()>
	Public Sub RestoreState(ByVal form As Form)
		' Only a minimized window is changed; Normal and Maximized windows are left as they are.
		If form.WindowState = FormWindowState.Minimized Then
			form.WindowState = Interop.NativeMethods.GetRestoreState(form.Handle)
		End If
	End Sub

End Module
