' Event data for a loaded document. It carries the title, the path and the application, so a
' handler can look up the model or its wrapper only when it needs it.
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public Class DocumentLoadedEventArgs
        Inherits EventArgs

        Private _application As ISWApplication
        Private _title As String
        Private _path As String

        Public ReadOnly Property Title() As String
            Get
                Return _title
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public Sub New(ByVal application As ISWApplication, ByVal title As String, ByVal path As String)
            _application = application
            _title = title
            _path = path
        End Sub

        Public Function [GetModel]() As ModelDoc2
            ' With a Nothing or empty path the model is found by title through GetOpenDocument;
            ' otherwise GetOpenDocumentByName gets the full path.
            If String.IsNullOrEmpty(_path) Then
                Return _application.Swx.GetOpenDocument(_title)
            Else
                Return _application.Swx.GetOpenDocumentByName(_path)
            End If
        End Function

        Public Function GetDocument() As ISWDocument
            ' Same choice as GetModel, but the lookup goes through the application wrapper and
            ' returns an ISWDocument.
            If String.IsNullOrEmpty(_path) Then
                Return _application.GetDocumentByTitle(_title)
            Else
                Return _application.GetDocument(_path)
            End If
        End Function
    End Class
End Namespace
