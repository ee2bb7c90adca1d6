Imports SolidWorks.Interop.sldworks

Namespace Managed
    Partial Public Class SWApplication

        ''' <summary>
        ''' Subscribes the handlers of this class to the notifications of SolidWorks.
        ''' </summary>
        Private Sub AttachEvents()
            ' Each AddHandler here has its RemoveHandler in DettachEvents with the same handler;
            ' adding a notification means adding both, or else its handler stays subscribed after
            ' detaching.
            AddHandler _application.DocumentLoadNotify2, AddressOf DocumentLoadHandler
            AddHandler _application.FileOpenPreNotify, AddressOf FileOpenPreHandler
            AddHandler _application.FileOpenPostNotify, AddressOf FileOpenPostHandler
            AddHandler _application.FileNewPreNotify, AddressOf FileNewPreHandler
            AddHandler _application.FileNewNotify2, AddressOf FileNew2Handler
            AddHandler _application.ReferenceNotFoundNotify, AddressOf ReferenceNotFoundHandler
            AddHandler _application.PromptForFilenameNotify, AddressOf PromptForFilenameHandler
            AddHandler _application.ActiveModelDocChangeNotify, AddressOf ActiveModelDocChangeHandler
            ' DestroyNotify is raised when SolidWorks itself goes away.
            AddHandler _application.DestroyNotify, AddressOf ApplicationDestroyHandler
        End Sub

        ''' <summary>
        ''' Removes what <see cref="AttachEvents"/> added; a second call does nothing.
        ''' </summary>
        Private Sub DettachEvents()
            ' Returns when no application is held, so a call before one is set, or after the field
            ' is cleared, throws nothing.
            If _application Is Nothing Then Return
            ' Removes the same nine handlers that AttachEvents adds; AddressOf yields delegates
            ' that compare equal to the added ones, so RemoveHandler finds them.
            RemoveHandler _application.DocumentLoadNotify2, AddressOf DocumentLoadHandler
            RemoveHandler _application.FileOpenPreNotify, AddressOf FileOpenPreHandler
            RemoveHandler _application.FileOpenPostNotify, AddressOf FileOpenPostHandler
            RemoveHandler _application.FileNewPreNotify, AddressOf FileNewPreHandler
            RemoveHandler _application.FileNewNotify2, AddressOf FileNew2Handler
            RemoveHandler _application.ReferenceNotFoundNotify, AddressOf ReferenceNotFoundHandler
            RemoveHandler _application.PromptForFilenameNotify, AddressOf PromptForFilenameHandler
            RemoveHandler _application.ActiveModelDocChangeNotify, AddressOf ActiveModelDocChangeHandler
            RemoveHandler _application.DestroyNotify, AddressOf ApplicationDestroyHandler
        End Sub
    End Class
End Namespace
