' Event data for reading or writing a document's third-party storage. A handler passes a storage
' name to GetStream and gets a stream on the document's model, opened in the direction ForWriting
' gives.
Imports System.IO

Namespace Managed.Events
    Public Class StorageEventArgs
        Inherits EventArgs

        Private _document As ISWDocument
        Private _forWriting As Boolean

        Public ReadOnly Property ForWriting() As Boolean
            Get
                Return _forWriting
            End Get
        End Property

        Public Sub New(ByVal document As ISWDocument, ByVal forWriting As Boolean)
            _document = document
            _forWriting = forWriting
        End Sub

        Public Function GetStream(ByVal storageName As String) As Stream
            Return Util.ThirdPartyStorageStream.Create(_document.Model, storageName, _forWriting)
        End Function
    End Class
End Namespace
