' Opens a document through the application wrapper with opened documents hidden, then turns
' visibility back on.
Imports System.Runtime.CompilerServices
Imports Evvovo.Cape.SolidWorks

Namespace Util

    Module SolidApplicationExtensions

        <Extension()>
        Public Function OpenDocumentInvisible(swApp As SolidApplication, path As String, openReadOnly As Boolean) As SolidDocument
            swApp.ToggleOpenDocumentsVisible(False)

            Try
                Dim result = swApp.OpenDocument(path, openReadOnly)
                Return result
            Finally
                swApp.ToggleOpenDocumentsVisible(True)
            End Try
        End Function
    End Module

End Namespace
