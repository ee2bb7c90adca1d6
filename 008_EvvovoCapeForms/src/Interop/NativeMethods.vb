Imports System.Runtime.InteropServices

Namespace Interop
''' <summary>
''' user32 calls for windows of other processes; they need Windows.
''' </summary>
Friend NotInheritable Class NativeMethods

	Private Const WPF_RESTORETOMAXIMIZED As Integer = &H2
	Private Const GWLP_HWNDPARENT As Integer = -8

	<StructLayout(LayoutKind.Sequential)>
	Private Structure POINT
		Public X As Integer
		Public Y As Integer
	End Structure

	<StructLayout(LayoutKind.Sequential)>
	Private Structure WINDOWPLACEMENT
		Public length As Integer
		Public flags As Integer
		Public showCmd As Integer
		Public ptMinPosition As POINT
		Public ptMaxPosition As POINT
		Public rcNormalPosition As RECT
	End Structure

	Private Sub New()
	End Sub

	<DllImport("user32.dll", SetLastError:=True)>
	Private Shared Function GetWindowPlacement(hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As <MarshalAs(UnmanagedType.Bool)> Boolean
	End Function

	<DllImport("user32.dll", SetLastError:=True)>
	Friend Shared Function GetWindowRect(hWnd As IntPtr, ByRef lpRect As RECT) As <MarshalAs(UnmanagedType.Bool)> Boolean
	End Function

	<DllImport("user32.dll", SetLastError:=True)>
	Friend Shared Function SetParent(hWndChild As IntPtr, hWndNewParent As IntPtr) As IntPtr
	End Function

	<DllImport("user32.dll", EntryPoint:="SetWindowLongPtr", SetLastError:=True)>
	Private Shared Function SetWindowLongPtr(hWnd As IntPtr, nIndex As Integer, dwNewLong As IntPtr) As IntPtr
	End Function

	''' <summary>
	''' The state a minimized window returns to: Maximized when it was maximized before, else Normal.
	''' </summary>
	Friend Shared Function GetRestoreState(hWnd As IntPtr) As FormWindowState
		Dim placement As New WINDOWPLACEMENT()
		placement.length = Marshal.SizeOf(placement)
		If Not GetWindowPlacement(hWnd, placement) Then
			Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
		End If
		Return If((placement.flags And WPF_RESTORETOMAXIMIZED) <> 0, FormWindowState.Maximized, FormWindowState.Normal)
	End Function

	''' <summary>
	''' Makes <paramref name="owner"/> the owner of the top-level window <paramref name="child"/>.
	''' </summary>
	Friend Shared Sub SetOwner(child As IntPtr, owner As IntPtr)
		SetWindowLongPtr(child, GWLP_HWNDPARENT, owner)
	End Sub
End Class
End Namespace
