Imports System.Collections.Generic

Namespace Util.Collections

''' <summary>
''' Represents an empty, read only, enumerator.
''' </summary>
''' <typeparam name="T"></typeparam>
Public NotInheritable Class EmptyEnumerator(Of T)
    Implements IEnumerator(Of T)

    ''' <summary>
    ''' Gets an already instantiated instance an empty enumerator of T.
    ''' </summary>
    Public Shared ReadOnly Instance As EmptyEnumerator(Of T) = New EmptyEnumerator(Of T)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EmptyEnumerator(Of T)" /> class. Do not use this constructor, however. Use the <see cref="Instance" /> field
    ''' and save memory on empty enumerators.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Current() As T Implements IEnumerator(Of T).Current
        Get
            ' Current is always the default of T. MoveNext never succeeds, so Current is never
            ' valid.
            Return Nothing
        End Get
    End Property

    Private ReadOnly Property IEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    ''' <summary>
    ''' This always returns False, so a loop over this enumerator never runs its body.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        Return False
    End Function

    ''' <summary>
    ''' There is no position to reset and nothing to release, which is what lets one shared Instance
    ''' serve all callers.
    ''' </summary>
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

    End Sub
End Class

End Namespace
