' Runs an action on each element of a sequence, in enumeration order, and disposes the enumerator
' afterwards. Both the sequence and the action must be non-null, or ArgumentNullException is
' thrown.
Namespace Util.Collections

Public Module EnumerableUtils

    Public Sub ForEach(Of T)(ByVal enumerable As IEnumerable(Of T), ByVal action As Action(Of T))
        If enumerable Is Nothing Then
            Throw New ArgumentNullException("enumerable")
        End If

        If action Is Nothing Then
            Throw New ArgumentNullException("action")
        End If

        Using enumerator As IEnumerator(Of T) = enumerable.GetEnumerator()
            While enumerator.MoveNext()
                Dim element As T = enumerator.Current
                action(element)
            End While
        End Using
    End Sub

End Module

End Namespace
