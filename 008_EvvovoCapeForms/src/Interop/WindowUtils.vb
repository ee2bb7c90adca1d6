Namespace Interop
''' <summary>
''' Parents, owns and measures windows by handle. A window of another process (the SolidWorks
''' frame on Windows) goes through user32; a WinForms window of this process is handled by
''' WinForms itself, so it works where user32 is not to be had.
''' </summary>
Public NotInheritable Class WindowUtils

	Private Sub New()
	End Sub

	''' <summary>
	''' Places <paramref name="child"/> in <paramref name="parent"/>. A top-level form of this
	''' process keeps its own window and message loop and is centered over the parent instead.
	''' </summary>
	Public Shared Sub SetParent(parent As IWin32Window, child As IWin32Window)
		Dim childForm As Form = TryCast(Control.FromHandle(child.Handle), Form)
		If childForm IsNot Nothing AndAlso Control.FromHandle(parent.Handle) IsNot Nothing Then
			Dim parentBounds As New Rectangle(GetLocation(parent.Handle), GetSize(parent.Handle))
			childForm.StartPosition = FormStartPosition.Manual
			childForm.Location = New Point(parentBounds.X + (parentBounds.Width - childForm.Width) \ 2,
										   parentBounds.Y + (parentBounds.Height - childForm.Height) \ 2)
		Else
			NativeMethods.SetParent(child.Handle, parent.Handle)
		End If
	End Sub

	''' <summary>
	''' Makes <paramref name="owner"/> the owner of <paramref name="child"/>, so the child stays
	''' above it. Forms of this process on different threads can't own each other in WinForms:
	''' the child then stays on top.
	''' </summary>
	Public Shared Sub SetOwner(owner As IWin32Window, child As IWin32Window)
		Dim childForm As Form = TryCast(Control.FromHandle(child.Handle), Form)
		Dim ownerControl As Control = Control.FromHandle(owner.Handle)
		If childForm IsNot Nothing AndAlso ownerControl IsNot Nothing Then
			Dim ownerForm As Form = ownerControl.FindForm()
			If ownerForm IsNot Nothing AndAlso Not ownerForm.InvokeRequired AndAlso Not childForm.InvokeRequired Then
				childForm.Owner = ownerForm
			Else
				childForm.TopMost = True
			End If
		Else
			NativeMethods.SetOwner(child.Handle, owner.Handle)
		End If
	End Sub

	Public Shared Function GetSize(hWnd As IntPtr) As Size
		Dim control As Control = Control.FromHandle(hWnd)
		If control IsNot Nothing Then
			Return control.Size
		End If
		Dim rect As RECT = GetWindowRect(hWnd)
		Return New Size(rect.Right - rect.Left, rect.Bottom - rect.Top)
	End Function

	Public Shared Function GetLocation(hWnd As IntPtr) As Point
		Dim control As Control = Control.FromHandle(hWnd)
		If control IsNot Nothing Then
			Return If(control.Parent Is Nothing, control.Location, control.PointToScreen(Point.Empty))
		End If
		Dim rect As RECT = GetWindowRect(hWnd)
		Return New Point(rect.Left, rect.Top)
	End Function

	Private Shared Function GetWindowRect(hWnd As IntPtr) As RECT
		Dim rect As RECT
		If Not NativeMethods.GetWindowRect(hWnd, rect) Then
			Throw New ComponentModel.Win32Exception()
		End If
		Return rect
	End Function
End Class
End Namespace
