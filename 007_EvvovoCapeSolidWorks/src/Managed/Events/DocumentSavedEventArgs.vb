Imports SolidWorks.Interop.swconst

Namespace Managed.Events
    Public Class DocumentSavedEventArgs
        Inherits EventArgs

        Private _saveType As swFileSaveTypes_e
        Private _path As String

        ''' <summary>
        ''' Gets the type of save performed by the event
        ''' </summary>
        Public ReadOnly Property SaveType() As swFileSaveTypes_e
            Get
                Return _saveType
            End Get
        End Property

        ''' <summary>
        ''' Gets the path of the document after saving
        ''' </summary>
        Public ReadOnly Property Path() As String
            Get
                Return _path
            End Get
        End Property

        ''' <summary>
        ''' Creates a new event with the given information
        ''' </summary>
        Public Sub New(ByVal saveType As swFileSaveTypes_e, ByVal path As String)
            _saveType = saveType
            _path = path
        End Sub

        ''' <summary>
        ''' Gets whether the document was saved with a new filename
        ''' </summary>
        Public ReadOnly Property SaveAs As Boolean
            Get
                ' True for every save type except swFileSave, so copy saves also count as SaveAs.
                ' Whenever SaveAsCopy is True, SaveAs is also True.
                Return Not (_saveType = swFileSaveTypes_e.swFileSave)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the document was saved as a copy
        ''' </summary>
        Public ReadOnly Property SaveAsCopy As Boolean
            Get
                ' Only the two copy variants qualify. A plain SaveAs leaves this False while
                ' SaveAs is True.
                Return _saveType = swFileSaveTypes_e.swFileSaveAsCopy OrElse _saveType = swFileSaveTypes_e.swFileSaveAsCopyAndOpen
            End Get
        End Property
    End Class
End Namespace
