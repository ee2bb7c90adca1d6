Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    Public Class SWLoadListener
        Inherits SWEventListener

        Public Event DocumentLoaded As EventHandler(Of DocumentLoadedEventArgs)

        ''' <summary>
        ''' Overridable, so a derived listener can act before, after or instead of raising
        ''' DocumentLoaded. Subscribers run one after another on the same args object.
        ''' </summary>
        Protected Overridable Sub OnDocumentLoaded(ByVal e As DocumentLoadedEventArgs)
            RaiseEvent DocumentLoaded(Me, e)
        End Sub

        Public Sub New(app As ISWApplication)
            MyBase.New(app)
        End Sub

        ''' <summary>
        ''' SolidWorks calls this with the loaded document's title and path and takes the returned
        ''' Integer as the notification's result.
        ''' </summary>
        Private Function DocumentLoadHandler(ByVal docTitle As String, ByVal docPath As String) As Integer
            ' DocumentLoadedEvent is the event's backing field. The args are only built when
            ' someone subscribed. The handler returns 0 either way.
            If DocumentLoadedEvent IsNot Nothing Then
                Dim e As New DocumentLoadedEventArgs(Application, docTitle, docPath)
                OnDocumentLoaded(e)
            End If
            Return 0
        End Function
        Protected Overrides Sub AttachEvents()
            ' AddressOf must resolve to a method matching DocumentLoadNotify2's delegate: two
            ' strings in, Integer out.
            AddHandler Application.Swx.DocumentLoadNotify2, AddressOf DocumentLoadHandler
        End Sub

        Protected Overrides Sub DettachEvents()
            ' When Swx is already Nothing, removal is skipped so detaching still completes without
            ' touching the application object.
            If Application.Swx IsNot Nothing Then
                RemoveHandler Application.Swx.DocumentLoadNotify2, AddressOf DocumentLoadHandler
            End If
        End Sub
    End Class
End Namespace
