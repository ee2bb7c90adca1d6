' Event data for a reference that could not be found. Path starts as the missing path and is
' writable, so a handler can give another location.
Namespace Managed.Events
    Public Class ReferenceNotFoundEventArgs
        Inherits EventArgs

        Private _Path As String

        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                _Path = value
            End Set
        End Property

        Public Sub New(ByVal path As String)
            Me.Path = path
        End Sub
    End Class
End Namespace
