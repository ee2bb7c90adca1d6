Imports System.Collections.ObjectModel

Namespace Util
''' <summary>
''' Stores a collection of strings that support wildcards.
''' </summary>
Public Class WildcardStringCollection
    Inherits Collection(Of String)

    ''' <summary>
    ''' Determines whether the specified value is contained in the collection. The collection items are compared using VB like operator.
    ''' </summary>
    ''' <param name="value">The string to compare.</param>
    ''' <returns>True if a collection item matches the value, False otherwise.</returns>
    Public Function ContainsLike(value As String) As Boolean

        ' see if the value matches one in the collection (this supports the * wildcard)
        For Each item As String In Me
            ' The item is the pattern and value is the text. Option Compare decides case
            ' sensitivity, and a Nothing value matches like an empty string.
            If value Like item Then Return True
        Next

        ' An empty collection never matches.
        Return False
    End Function

End Class
End Namespace
