Option Explicit On
Option Strict On
Option Infer On

Imports System.Collections

Namespace Interop
	''' <summary>
	''' Provides easy-to-use methods for working with COM objects.
	''' </summary>
	<Obsolete("Use MarshalUtils instead.")>
	Public NotInheritable Class InteropUtil
		Private Sub New()
		End Sub

		''' <summary>
		''' Releases each element once.
		''' </summary>
		Public Shared Sub ReleaseComArray(comObjects As IEnumerable)
			MarshalUtils.ReleaseComList(comObjects)
		End Sub

		''' <summary>
		''' Casts the contents of <paramref name="array"/> and returns an array of type <typeparamref name="TOutput"/>.
		''' </summary>
		Public Shared Function CastArray(Of TOutput)(array As Object) As TOutput()
			Return MarshalUtils.CastArray(Of TOutput)(array)
		End Function

		Public Shared Function CastArray(Of TInput, TOutput)(array As TInput()) As TOutput()
			' Forwards through the Object overload, so the elements of array must be reference
			' types.
			Return MarshalUtils.CastArray(Of TOutput)(CType(array, Object))
		End Function
	End Class
End Namespace
