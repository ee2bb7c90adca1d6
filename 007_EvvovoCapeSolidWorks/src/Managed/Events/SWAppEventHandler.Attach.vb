Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Managed.Events
Partial Public Class SWAppEventHandler

    ''' <summary>
    ''' The notifications this handler is subscribed to.
    ''' </summary>
    Private ReadOnly _attached As New HashSet(Of swAppNotify_e)

    ''' <summary>
    ''' Subscribes to the given SolidWorks notifications; one already subscribed is skipped.
    ''' </summary>
    Public Sub AttachEvents(ParamArray eventTypes() As swAppNotify_e)
        ' Read once, so every subscription made in this call goes to the same application object.
        Dim app As SldWorks = _swApp.Swx
        For Each eventType As swAppNotify_e In eventTypes
            ' Add returns False for a notification already in the set, so a type repeated in the
            ' array or across calls never subscribes its handler twice, which would make it run
            ' twice per notification.
            If Not _attached.Add(eventType) Then Continue For
            Select Case eventType
                Case swAppNotify_e.swAppDocumentLoadNotify2
                    AddHandler app.DocumentLoadNotify2, AddressOf DocumentLoadHandler
                Case swAppNotify_e.swAppFileOpenPreNotify
                    AddHandler app.FileOpenPreNotify, AddressOf DocumentPreOpenHandler
                Case swAppNotify_e.swAppFileOpenPostNotify
                    AddHandler app.FileOpenPostNotify, AddressOf DocumentOpenHandler
                Case swAppNotify_e.swAppFileNewNotify2
                    AddHandler app.FileNewNotify2, AddressOf FileNewHandler
                Case swAppNotify_e.swAppFileNewPreNotify
                    AddHandler app.FileNewPreNotify, AddressOf FileNewPreHandler
                Case swAppNotify_e.swAppBeginTranslationNotify
                    AddHandler app.BeginTranslationNotify, AddressOf BeginTranslationHandler
                Case swAppNotify_e.swAppEndTranslationNotify
                    AddHandler app.EndTranslationNotify, AddressOf EndTranslationHandler
                ' An unsupported type is taken out of the set again before the throw, so the set
                ' lists only subscribed types; types earlier in the same array stay subscribed,
                ' e.g. (swAppFileOpenPostNotify, an unsupported type) leaves the open handler
                ' attached.
                Case Else
                    _attached.Remove(eventType)
                    Throw New ArgumentOutOfRangeException(NameOf(eventTypes), eventType, Nothing)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Removes every subscription made by <see cref="AttachEvents"/>.
    ''' </summary>
    Public Sub DettachEvents()
        Dim app As SldWorks = _swApp.Swx
        ' Without an application nothing is removed, yet the set is still cleared below.
        If app IsNot Nothing Then
            ' Each type in the set maps to exactly the handler that AttachEvents added for it; no
            ' Case Else is needed because unsupported types never stay in the set.
            For Each eventType As swAppNotify_e In _attached
                Select Case eventType
                    Case swAppNotify_e.swAppDocumentLoadNotify2
                        RemoveHandler app.DocumentLoadNotify2, AddressOf DocumentLoadHandler
                    Case swAppNotify_e.swAppFileOpenPreNotify
                        RemoveHandler app.FileOpenPreNotify, AddressOf DocumentPreOpenHandler
                    Case swAppNotify_e.swAppFileOpenPostNotify
                        RemoveHandler app.FileOpenPostNotify, AddressOf DocumentOpenHandler
                    Case swAppNotify_e.swAppFileNewNotify2
                        RemoveHandler app.FileNewNotify2, AddressOf FileNewHandler
                    Case swAppNotify_e.swAppFileNewPreNotify
                        RemoveHandler app.FileNewPreNotify, AddressOf FileNewPreHandler
                    Case swAppNotify_e.swAppBeginTranslationNotify
                        RemoveHandler app.BeginTranslationNotify, AddressOf BeginTranslationHandler
                    Case swAppNotify_e.swAppEndTranslationNotify
                        RemoveHandler app.EndTranslationNotify, AddressOf EndTranslationHandler
                End Select
            Next
        End If
        ' An empty set lets a later AttachEvents subscribe every type again.
        _attached.Clear()
    End Sub
End Class
End Namespace
