Imports SolidWorks.Interop.sldworks

''' <summary>
''' What a restart of SolidWorks keeps: visibility, who controls the application and the window
''' state.
''' </summary>
Friend NotInheritable Class ApplicationState

    ''' <summary>
    ''' Set only by Capture and read only by Apply.
    ''' </summary>
    Private _visible As Boolean
    Private _userControl As Boolean
    Private _userControlBackground As Boolean
    Private _frameState As Integer

    ''' <summary>
    ''' Private, so instances come only from Capture.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads visibility, the two control flags and the window state of a running application.
    ''' </summary>
    Public Shared Function Capture(application As SldWorks) As ApplicationState
        If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
        Return New ApplicationState() With {
            ._visible = application.Visible,
            ._userControl = application.UserControl,
            ._userControlBackground = application.UserControlBackground,
            ._frameState = application.FrameState}
    End Function

    Public Sub Apply(application As SldWorks)
        If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
        ' Writes the captured values onto application, which may be another instance than the
        ' captured one, e.g. SolidWorks started anew.
        application.UserControl = _userControl
        application.UserControlBackground = _userControlBackground
        application.Visible = _visible
        application.FrameState = _frameState
    End Sub
End Class
