' Checks whether every character of a string is a digit per Char.IsDigit; an empty string passes.
Imports System

Namespace Util

    Public NotInheritable Class StringUtils

        Private Sub New()
        End Sub

        Public Shared Function IsDigits(ByVal value As String) As Boolean
            For Each c As Char In value
                If Not Char.IsDigit(c) Then Return False
            Next

            Return True
        End Function

    End Class

End Namespace
