' Wraps an enumerator over COM objects and releases each item's runtime callable wrapper when
' MoveNext leaves it. Setting KeepInstance skips that release once. Dispose releases the current
' item and disposes the inner enumerator.
Option Explicit On
Option Strict On
Option Infer On

Namespace Interop
	Public Class ComEnumerator(Of T)
		Implements IEnumerator(Of T)

		Public Sub New(innerEnumerator As IEnumerator(Of T))
			_innerEnumerator = innerEnumerator
		End Sub

		Public Sub New(list As IEnumerable(Of T))
			Me.New(list.GetEnumerator)
		End Sub

		''' <summary>
		''' A non-Nothing list must be an Object array, or the cast throws. Nothing yields an empty
		''' enumeration.
		''' </summary>
		Public Sub New(list As Object)
			If list Is Nothing Then
				_innerEnumerator = Enumerable.Empty(Of T).GetEnumerator
			Else
				Dim comEnumerable As Object() = CType(list, Object())
				_innerEnumerator = comEnumerable.Cast(Of T)().GetEnumerator
			End If
		End Sub

		Private _innerEnumerator As IEnumerator(Of T)

		''' <summary>
		''' Set this while on an item to keep it alive past the next MoveNext. It covers only that
		''' one item, because MoveNext and Reset clear it.
		''' </summary>
		Public Property KeepInstance As Boolean

		Public ReadOnly Property Current As T Implements IEnumerator(Of T).Current
			Get
				Return _innerEnumerator.Current
			End Get
		End Property

		Private ReadOnly Property IEnumerator_Current As Object Implements Collections.IEnumerator.Current
			Get
				Return Me.Current
			End Get
		End Property

		Public Function MoveNext() As Boolean Implements Collections.IEnumerator.MoveNext

			' Callers must not use the previous Current after advancing unless KeepInstance was
			' set for it.
			If _innerEnumerator.Current IsNot Nothing AndAlso Not _KeepInstance Then Runtime.InteropServices.Marshal.ReleaseComObject(_innerEnumerator.Current)
			_KeepInstance = False

			Return _innerEnumerator.MoveNext
		End Function

		Public Sub Reset() Implements Collections.IEnumerator.Reset
			' Reset clears the flag but does not release the current item.
			_KeepInstance = False
			_innerEnumerator.Reset()
		End Sub

#Region " IDisposable Support "
		Private _disposedValue As Boolean ' To detect redundant calls

		' IDisposable
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not _disposedValue Then
				If disposing Then
					' Disposal releases the current item even if KeepInstance is set.
					If _innerEnumerator.Current IsNot Nothing Then
						Runtime.InteropServices.Marshal.ReleaseComObject(_innerEnumerator.Current)
					End If

					_innerEnumerator.Dispose()
				End If

				_disposedValue = True
			End If
		End Sub

#Region " IDisposable Support "
		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub
#End Region
#End Region

	End Class
End Namespace
