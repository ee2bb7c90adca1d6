Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes

Namespace Interop
	''' <summary>
	''' Represents a COM- or native stream as an instance of <see cref="System.IO.Stream"/>.
	''' </summary>
	Public Class ComStream
		Inherits System.IO.Stream

		''' <summary>
		''' Gets/sets the COM stream represented by this instance of <see cref="ComStream"/>.
		''' Returns nothing if the stream hasn't been set yet or has been disposed.
		''' </summary>
		Protected Property Stream As IStream

		''' <summary>
		''' For subclasses that assign Stream later. Until then every member that checks Stream
		''' throws ObjectDisposedException.
		''' </summary>
		Protected Sub New()
		End Sub

		Public Sub New(stream As IStream)
			If stream Is Nothing Then Throw New ArgumentNullException(NameOf(stream))
			Me.Stream = stream
		End Sub

		Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
			If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")

			Dim bytesRead As Integer = 0
			' The COM call writes the byte count into a pinned boxed Integer so the address stays
			' fixed. The count must be read back from the pinned box (h.Target): bytesRead is a
			' separate copy, and VB passes a copy of a boxed value on to Alloc.
			Dim bytesReadObj As Object = bytesRead
			Dim h As Runtime.InteropServices.GCHandle
			Try
				h = Runtime.InteropServices.GCHandle.Alloc(bytesReadObj, GCHandleType.Pinned)
				Dim pBytesRead As IntPtr = h.AddrOfPinnedObject()

				' IStream.Read fills its buffer from index 0. A nonzero offset therefore reads
				' into a temporary array and copies the bytesRead bytes to the offset.
				If offset <> 0 Then
					Dim temp() As Byte = New Byte(count - 1) {}

					Me.Stream.Read(temp, count, pBytesRead)
					bytesRead = CInt(h.Target)
					Array.Copy(temp, 0, buffer, offset, bytesRead)
				Else
					Me.Stream.Read(buffer, count, pBytesRead)
					bytesRead = CInt(h.Target)
				End If
			Finally
				If h.IsAllocated Then h.Free()
			End Try

			Return bytesRead
		End Function

		Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
			If buffer Is Nothing Then Throw New ArgumentNullException(NameOf(buffer))
			If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")

			' IStream.Write takes bytes from index 0, so a nonzero offset first copies the range
			' into a temporary array.
			If offset <> 0 Then
				Dim nCount As Integer = count
				Dim temp() As Byte = New Byte(nCount) {}

				Array.Copy(buffer, offset, temp, 0, nCount)

				Me.Stream.Write(temp, nCount, IntPtr.Zero)
			Else
				Me.Stream.Write(buffer, count, IntPtr.Zero)
			End If
		End Sub

		Public Overrides Function Seek(offset As Long, origin As System.IO.SeekOrigin) As Long
			If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")

			Dim newPos As Long = 0
			' The new position is returned through a pinned boxed Long, the same way Read returns
			' its count.
			Dim newPosObj As Object = newPos

			Dim handle As Runtime.InteropServices.GCHandle
			Try
				handle = Runtime.InteropServices.GCHandle.Alloc(newPosObj, GCHandleType.Pinned)
				Dim pNewPos As IntPtr = handle.AddrOfPinnedObject()

				' The SeekOrigin values Begin, Current and End equal the IStream seek origins 0, 1
				' and 2, so the cast passes them through unchanged.
				Me.Stream.Seek(offset, CInt(origin), pNewPos)
				newPos = CLng(handle.Target)
			Finally
				If handle.IsAllocated Then handle.Free()
			End Try

			Return newPos
		End Function

		Public Overrides ReadOnly Property Length As Long
			Get
				If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")
				Dim info As New System.Runtime.InteropServices.ComTypes.STATSTG()
				Me.Stream.Stat(info, 1)
				' cbSize is the stream size in bytes.
				Return info.cbSize
			End Get
		End Property

		Public Overrides Sub Flush()
			If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")
			Me.Stream.Commit(0)
		End Sub

		''' <summary>
		''' Close commits the stream and then releases it. Afterwards Stream is Nothing, so later
		''' calls throw ObjectDisposedException and a second Close does nothing.
		''' </summary>
		Public Overrides Sub Close()
			If Me.Stream IsNot Nothing Then
				Me.Stream.Commit(0)
				Me.Dispose(False)
			End If
		End Sub

		Public Overrides ReadOnly Property CanRead As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanWrite As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property CanSeek As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides Property Position As Long
			Get
				' Seeking 0 from Current reports the position without moving it.
				Return Me.Seek(0, System.IO.SeekOrigin.Current)
			End Get
			Set(value As Long)
				Me.Seek(value, System.IO.SeekOrigin.Begin)
			End Set
		End Property

		Public Overrides Sub SetLength(value As Long)
			If Me.Stream Is Nothing Then Throw New ObjectDisposedException("stream")
			Me.Stream.SetSize(value)
		End Sub

		Protected Overrides Sub Dispose(disposing As Boolean)
			MyBase.Dispose(disposing)

			' The stream is released whatever the disposing value, so Close, which passes False,
			' still frees it.
			If Me.Stream IsNot Nothing Then
				Marshal.ReleaseComObject(Me.Stream)
				Me.Stream = Nothing
			End If
		End Sub
	End Class
End Namespace
