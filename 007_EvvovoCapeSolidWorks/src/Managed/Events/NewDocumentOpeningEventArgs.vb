' Event data raised before a new document is created, giving its document type and template. As a
' CancelEventArgs it also carries a Cancel flag for handlers.
Imports System.ComponentModel
Imports SolidWorks.Interop.swconst

Namespace Managed.Events
    Public Class NewDocumentOpeningEventArgs
        Inherits CancelEventArgs

        Private _documentType As swDocumentTypes_e
        Private _template As String

        Public ReadOnly Property DocumentType() As swDocumentTypes_e
            Get
                Return _documentType
            End Get
        End Property

        Public ReadOnly Property Template() As String
            Get
                Return _template
            End Get
        End Property

        ''' <summary>
        ''' Both values are fixed here; handlers can read them but not change them.
        ''' </summary>
        Public Sub New(ByVal documentType As swDocumentTypes_e, ByVal template As String)
            _documentType = documentType
            _template = template
        End Sub
    End Class
End Namespace
