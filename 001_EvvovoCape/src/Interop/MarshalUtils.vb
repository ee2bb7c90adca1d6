Option Explicit On
Option Strict On
Option Infer On

Imports System.Collections
Imports System.Runtime.InteropServices
Imports System.Security
Imports System.Collections.Generic
Imports System

Namespace Interop
	''' <summary>
	''' Provides easy-to-use methods for working with COM objects.
	''' </summary>
	Public NotInheritable Class MarshalUtils
		
		Const _unavailableError As Integer = &H800401E3
		
		Private Sub New()
		End Sub
		
		''' <summary>
		''' Gets the active object, or nothing if the object was not found.
		''' </summary>
		''' <param name="progId">ProgId of interest.</param>
		Public Shared Function GetActiveObject(progId As String) As Object
			Try
				Return Marshal.GetActiveObject(progId)
			Catch ex As COMException
				' Only this HRESULT is turned into Nothing. Every other COM error propagates.
				If ex.ErrorCode = _unavailableError Then
					Return Nothing
				End If
				Throw
			End Try
		End Function
		
		''' <overloads>Allows strongly typed enumeration of COM object lists.</overloads>
		''' <summary>
		''' Enumerates COM objects in an external list, avoiding casting errors.
		''' </summary>
		''' <param name="list">A list of COM objects.</param>
		Public Shared Function EnumerateComObjects(Of T)(list As Object) As IEnumerable(Of T)
			' Nothing yields an empty sequence. A list that is not IEnumerable throws
			' InvalidCastException.
			If list Is Nothing Then
				Return Enumerable.Empty(Of T)
			Else
				' The cast to IEnumerable selects the non-generic iterator overload, not this
				' method again.
				Return EnumerateComObjects(Of T)(CType(list, IEnumerable))
			End If
		End Function
		
		''' <summary>
		''' Decrements each object's reference count by one. The FinalRelease variants set the count
		''' to zero, which leaves every other reference to the same object unusable.
		''' </summary>
		Public Shared Sub ReleaseComList(Of T)(list As IEnumerable(Of T))
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			For Each com In list
				Marshal.ReleaseComObject(com)
			Next
		End Sub
		
		Public Shared Sub FinalReleaseComList(Of T)(list As IEnumerable(Of T))
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			For Each com In list
				Marshal.FinalReleaseComObject(com)
			Next
		End Sub
		
		Public Shared Sub ReleaseComList(list As IEnumerable)
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			For Each com In list
				Marshal.ReleaseComObject(com)
			Next
		End Sub
		
		Public Shared Sub FinalReleaseComList(list As IEnumerable)
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			For Each com In list
				Marshal.FinalReleaseComObject(com)
			Next
		End Sub
		
		''' <summary>
		''' Casts the contents of <paramref name="array"/> and returns an array of type <typeparamref name="TOutput"/>.
		''' </summary>
		Public Shared Function CastArray(Of TOutput)(array As Object) As TOutput()
			If array Is Nothing Then Throw New ArgumentNullException(NameOf(array))
			If array Is Nothing Then Throw New System.ArgumentNullException(NameOf(array))

			' Arrays of value types fail the CType to Object() below. Arrays of reference types
			' pass through array covariance.
			If Not array.GetType.IsArray Then Throw New ArgumentException("Object not an array.")

			Return MarshalUtils.CastArray(Of Object, TOutput)(CType(array, Object()))
		End Function
		
		Public Shared Function CastArray(Of TInput, TOutput)(array As TInput()) As TOutput()
			If array Is Nothing Then Throw New ArgumentNullException(NameOf(array))
			
			' Each item is cast on its own. The first item that does not convert throws
			' InvalidCastException, and no array is returned.
			Return System.Array.ConvertAll(Of TInput, TOutput)(array, AddressOf CastArrayItem(Of TInput, TOutput))
		End Function
		
		Private Shared Function CastArrayItem(Of TInput, TOutput)(item As TInput) As TOutput
			' Going through Object lets the generic cast compile, because TInput has no static
			' conversion to TOutput.
			Return CType(CType(item, Object), TOutput)
		End Function
		
		''' <summary>
		''' Enumerates COM objects in an external list, avoiding casting errors.
		''' </summary>
		''' <param name="list">A list of COM objects.</param>
		Public Shared Iterator Function EnumerateComObjects(Of T)(list As IEnumerable) As IEnumerable(Of T)
			
			' As an iterator, this check runs on the first MoveNext, not when the method is
			' called.
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			' Each element is released once the consumer moves on. A caller must not use a yielded
			' object after requesting the next one.
			For Each com As T In list
				Try
					Yield com
				Finally
					' The Finally also runs when the consumer stops early or disposes the
					' enumerator, so the current element is released then too.
					If com IsNot Nothing Then Marshal.ReleaseComObject(com)
				End Try
			Next
		End Function
		
		''' <summary>
		''' Enumerates COM objects in an external list, avoiding casting errors.
		''' </summary>
		''' <param name="list">A list of COM objects.</param>
		Public Shared Iterator Function EnumerateComObjects(Of T)(list As IEnumerable(Of T)) As IEnumerable(Of T)
			
			If list Is Nothing Then Throw New System.ArgumentNullException(NameOf(list))
			
			For Each com As T In list
				Try
					Yield com
				Finally
					If com IsNot Nothing Then Marshal.ReleaseComObject(com)
				End Try
			Next
		End Function
	End Class
End Namespace
