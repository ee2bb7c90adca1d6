' Event data for a newly created document: its type, the template it came from and the ModelDoc2
' it produced. Handlers reach the model through GetModelDoc, or the wrapper through GetDocument.
' Both calls set a flag, so code in the same assembly can read WasModelAccessed afterwards to
' learn whether any handler used the model.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public Class NewDocumentOpenedEventArgs
        Inherits EventArgs

        Private _application As ISWApplication
        Private _documentType As swDocumentTypes_e
        Private _template As String
        Private _model As ModelDoc2
        ''' <summary>
        ''' Set only by GetModelDoc and never reset, so it stays False when no handler asked for the
        ''' model.
        ''' </summary>
        Private _wasModelAccessed As Boolean

        Public ReadOnly Property DocumentType() As swDocumentTypes_e
            Get
                Return _documentType
            End Get
        End Property

        ''' <summary>
        ''' Gets the template used to open this new document
        ''' </summary>
        Public ReadOnly Property Template() As String
            Get
                Return _template
            End Get
        End Property

        Friend ReadOnly Property WasModelAccessed() As Boolean
            Get
                Return _wasModelAccessed
            End Get
        End Property

        Public Sub New(ByVal application As ISWApplication, ByVal model As ModelDoc2, ByVal documentType As swDocumentTypes_e, ByVal template As String)
            _application = application
            _model = model
            _documentType = documentType
            _template = template
        End Sub

        Public Function GetModelDoc() As ModelDoc2
            ' The flag is set even when the stored model is Nothing.
            _wasModelAccessed = True
            Return _model
        End Function

        Public Function GetDocument() As ISWDocument
            ' Goes through GetModelDoc, so asking for the wrapper also marks the model as
            ' accessed.
            Return _application.GetDocument(GetModelDoc())
        End Function
    End Class
End Namespace
