Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks

Namespace Managed.Events
    ''' <summary>
    ''' FileOpenPreNotify becomes the cancellable DocumentOpening event, and FileOpenPostNotify
    ''' becomes DocumentOpened. Each event's args are built only when it has subscribers.
    ''' </summary>
    Public Class SWOpenAdapter
        Inherits SWEventListener

        Public Event DocumentOpening As EventHandler(Of DocumentOpeningEventArgs)

        ''' <summary>
        ''' All subscribers get the same args object in turn, so the Cancel value read afterwards is
        ''' whatever it holds once the last handler returns.
        ''' </summary>
        Protected Overridable Sub OnDocumentOpening(ByVal e As DocumentOpeningEventArgs)
            RaiseEvent DocumentOpening(Me, e)
        End Sub

        Public Event DocumentOpened As EventHandler(Of DocumentOpenedEventArgs)

        Protected Overridable Sub OnDocumentOpened(ByVal e As DocumentOpenedEventArgs)
            RaiseEvent DocumentOpened(Me, e)
        End Sub

        Public Sub New(app As ISWApplication)
            MyBase.New(app)
        End Sub

        ''' <summary>
        ''' The Integer returned here goes back to SolidWorks as the result of its pre-open
        ''' notification.
        ''' </summary>
        Private Function DocumentPreOpenHandler(ByVal fileName As String) As Integer
            ' With no subscribers, no args are built and 0 is returned.
            If DocumentOpeningEvent IsNot Nothing Then
                ' These args hold only the file name. DocumentOpenedEventArgs also gets
                ' Application.
                Dim e As New DocumentOpeningEventArgs(fileName)
                OnDocumentOpening(e)

                ' Reports 1 when any handler set Cancel, otherwise 0.
                Return If(e.Cancel, 1, 0)
            Else
                Return 0
            End If
        End Function

        Private Function DocumentOpenHandler(ByVal fileName As String) As Integer
            ' The args are built only when there are subscribers. The handler returns 0 regardless
            ' of what the handlers do.
            If DocumentOpenedEvent IsNot Nothing Then
                ' Application and the file name are passed together so subscribers can reach the
                ' application object.
                Dim e As New DocumentOpenedEventArgs(Application, fileName)
                OnDocumentOpened(e)
            End If
            Return 0
        End Function
        Protected Overrides Sub AttachEvents()
            ' The pre and post handlers are added as a pair, and DettachEvents removes the same
            ' pair.
            AddHandler Application.Swx.FileOpenPreNotify, AddressOf DocumentPreOpenHandler
            AddHandler Application.Swx.FileOpenPostNotify, AddressOf DocumentOpenHandler
        End Sub

        Protected Overrides Sub DettachEvents()
            ' With Swx already Nothing, both removals are skipped.
            If Application.Swx IsNot Nothing Then
                RemoveHandler Application.Swx.FileOpenPreNotify, AddressOf DocumentPreOpenHandler
                RemoveHandler Application.Swx.FileOpenPostNotify, AddressOf DocumentOpenHandler
            End If
        End Sub
    End Class
End Namespace
