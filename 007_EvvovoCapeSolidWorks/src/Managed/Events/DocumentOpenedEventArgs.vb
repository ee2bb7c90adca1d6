' Event data for a document that has just opened. It stores the application and path, so a handler
' can resolve the model or wrapper when needed.
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public Class DocumentOpenedEventArgs
        Inherits EventArgs

        Private _application As ISWApplication
        Private _path As String

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public Sub New(ByVal application As ISWApplication, ByVal path As String)
            _application = application
            _path = path
        End Sub

        Public Function [GetModel]() As ModelDoc2
            ' The lookup is by the full path, so it finds the document only while it is still open
            ' under that name.
            Return _application.Swx.GetOpenDocumentByName(_path)
        End Function

        Public Function GetDocument() As ISWDocument
            Return _application.GetDocument(_path)
        End Function
    End Class
End Namespace
