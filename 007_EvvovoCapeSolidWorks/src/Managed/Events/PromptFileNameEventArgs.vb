' Event data for a file-name prompt. The mode, document type and cause are fixed at construction,
' while Path stays writable so a handler can supply the file to use.
Imports SolidWorks.Interop.swconst

Namespace Managed.Events
    Public Class PromptFileNameEventArgs
        Inherits EventArgs

        Private _mode As PromptFileNameMode
        Private _Path As String
        Private _documentType As swDocumentTypes_e
        Private _cause As swPrompForFilenameCause_e

        Public ReadOnly Property Mode() As PromptFileNameMode
            Get
                Return _mode
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the path of the file to use or open.
        ''' </summary>
        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                ' No check is made, so Nothing or an empty string replaces the path as given.
                _Path = value
            End Set
        End Property

        Public ReadOnly Property DocumentType() As swDocumentTypes_e
            Get
                Return _documentType
            End Get
        End Property

        Public ReadOnly Property Cause() As swPrompForFilenameCause_e
            Get
                Return _cause
            End Get
        End Property

        Public Sub New(ByVal mode As PromptFileNameMode, ByVal path As String, ByVal documentType As swDocumentTypes_e, ByVal cause As swPrompForFilenameCause_e)
            _mode = mode
            ' Assigned through the property, so the initial value takes the same path as any
            ' handler's later change.
            Me.Path = path
            _documentType = documentType
            _cause = cause
        End Sub
    End Class
End Namespace
