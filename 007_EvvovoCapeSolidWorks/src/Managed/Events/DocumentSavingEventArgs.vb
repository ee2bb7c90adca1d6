' Event data raised before a document is saved. Handlers can set Handled, inherited from
' HandledEventArgs, and for a Save As they can redirect the target path.
Imports System.ComponentModel
Imports System.IO

Namespace Managed.Events
    Public Class DocumentSavingEventArgs
        Inherits HandledEventArgs

        Private _isSaveAs As Boolean
        Private _path As String

        Public ReadOnly Property IsSaveAs() As Boolean
            Get
                Return _isSaveAs
            End Get
        End Property

        Public Property Path() As String
            Get
                Return _path
            End Get
            Set(ByVal value As String)
                ' The path is fixed for a plain save: the setter throws unless the event was built
                ' with isSaveAs True, and SetFileName goes through this setter too.
                If Not _isSaveAs Then
                    Throw New InvalidOperationException("Cannot modify the path when SaveAs is not used.")
                End If
                _path = value
            End Set
        End Property

        Public Sub New(ByVal path As String, ByVal isSaveAs As Boolean)
            _path = path
            _isSaveAs = isSaveAs
        End Sub

        ''' <summary>
        ''' For SaveAs events, sets the path with the given filename, keeping the existing directory.
        ''' </summary>
        Public Sub SetFileName(ByVal fileName As String)
            If Not String.IsNullOrEmpty(_path) Then
                ' Example: with path C:\Work\a.sldprt and fileName b.sldprt, Path becomes
                ' C:\Work\b.sldprt. With a Nothing or empty path nothing changes.
                Path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(_path), fileName)
            End If
        End Sub
    End Class
End Namespace
