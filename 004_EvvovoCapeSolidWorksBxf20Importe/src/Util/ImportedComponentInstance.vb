' Wraps a component file name and its transform array as read-only values and turns them into
' InsertComponentInfo objects, one at a time or for a whole sequence, always passing Nothing as
' the third argument.
Namespace Util
    Public Class ImportedComponentInstance

        Public ReadOnly Property FileName As String

        Public ReadOnly Property Transform As Double()

        Public Sub New(fileName As String, transform As Double())
            Me._fileName = fileName
            Me._transform = transform
        End Sub

        Public Function ToComponentInfo() As InsertComponentInfo
            Dim result = New InsertComponentInfo(Me._fileName, Me._transform, Nothing)
            Return result
        End Function

        ''' <summary>
        ''' Keeps the input order; an empty sequence gives an empty array.
        ''' </summary>
        Public Shared Function ToComponentInfos(components As IEnumerable(Of ImportedComponentInstance)) As InsertComponentInfo()
            Dim result As New List(Of InsertComponentInfo)()
            For Each item In components
                result.Add(item.ToComponentInfo())
            Next
            Return result.ToArray()
        End Function

    End Class
End Namespace
