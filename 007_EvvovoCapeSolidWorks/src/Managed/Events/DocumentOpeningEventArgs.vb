' Event data for a document about to open from Path. Because it is a CancelEventArgs, it carries a
' Cancel flag that handlers can set.
Imports System.ComponentModel

Namespace Managed.Events
    Public Class DocumentOpeningEventArgs
        Inherits CancelEventArgs

        Private _path As String

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public Sub New(ByVal path As String)
            _path = path
        End Sub
    End Class
End Namespace
