' Opens the schema files embedded in the assembly as streams, one per listed resource name, lazily
' as the caller enumerates. The class only holds shared members and cannot be instantiated.
Imports System.IO
Imports System.Reflection

Namespace Schema
Friend NotInheritable Class SchemaConstants

#Region "Constructor"

    Private Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Methods"

    Public Shared Iterator Function GetSchemaResources() As IEnumerable(Of Stream)
        For Each schemaFileName In _resources
            Dim resourceFile As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(schemaFileName)
            If (resourceFile Is Nothing) Then
                ' A missing resource stops enumeration here, after the earlier streams have
                ' already been yielded. Each yielded stream is new and is left to the caller to
                ' dispose.
                Throw New InvalidOperationException("Failed to load schema file from assembly.")
            End If
            Yield resourceFile
        Next
    End Function

#End Region

#Region "Fields"

    Private Shared ReadOnly _resources As String() = {
        "Evvovo.Cape.SolidWorks.Bxf20.Importer.bxf2.xsd",
        "Evvovo.Cape.SolidWorks.Bxf20.Importer.bxf2core.xsd",
        "Evvovo.Cape.SolidWorks.Bxf20.Importer.bxf2snippet.xsd"
    }

#End Region

End Class
End Namespace
