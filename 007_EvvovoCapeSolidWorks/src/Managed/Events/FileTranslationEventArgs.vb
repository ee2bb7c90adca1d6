' Event data for a file translation notice. It carries the file path and a
' swTranslationNotifyOptions_e value, both fixed when the object is built, with no way for
' handlers to change them.
Imports SolidWorks.Interop.swconst

Namespace Managed.Events
    Public Class FileTranslationEventArgs
        Inherits EventArgs

        Private _path As String
        Private _options As swTranslationNotifyOptions_e

        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        Public ReadOnly Property Options() As swTranslationNotifyOptions_e
            Get
                Return _options
            End Get
        End Property

        Public Sub New(ByVal path As String, ByVal options As swTranslationNotifyOptions_e)
            _path = path
            _options = options
        End Sub
    End Class
End Namespace
