' Turns SolidWorks application notifications into .NET events with typed argument objects. The
' constructor stores the application and attaches the notification types it is given. Each handler
' returns 0 at once when its event has no subscriber; otherwise it builds the arguments, raises
' the event and returns the integer the application expects. The pre-open and pre-new handlers
' return 1 when a subscriber set Cancel. When the application wrapper raises Disposing, all
' attached notifications are detached.
Imports System
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Managed.Events
Partial Public Class SWAppEventHandler

    Public Sub New(swApp As ISWApplication, ParamArray eventTypes() As swAppNotify_e)
        If swApp Is Nothing Then Throw New ArgumentNullException(NameOf(swApp))
        Me._swApp = swApp

        ' Calling with no event types passes an empty array, which is still forwarded; only an
        ' explicit Nothing skips attachment.
        If eventTypes IsNot Nothing Then        ' if CTOR has event types, we simply attach to them
            AttachEvents(eventTypes)
        End If
    End Sub

#Region "Events"

    Public Event NewDocumentOpening As EventHandler(Of NewDocumentOpeningEventArgs)
    Public Event NewDocumentOpened As EventHandler(Of NewDocumentOpenedEventArgs)
    Public Event DocumentOpening As EventHandler(Of DocumentOpeningEventArgs)
    Public Event DocumentOpened As EventHandler(Of DocumentOpenedEventArgs)
    Public Event DocumentLoaded As EventHandler(Of DocumentLoadedEventArgs)
    Public Event DocumentTranslating As EventHandler(Of FileTranslationEventArgs)
    Public Event DocumentTranslated As EventHandler(Of FileTranslationEventArgs)

#End Region

#Region "App event attachment handlers"

    Private WithEvents _swApp As ISWApplication

    Private Function DocumentLoadHandler(docTitle As String, docPath As String) As Integer
        ' The event's backing delegate is Nothing when nobody subscribed, which avoids building
        ' arguments that no one would read.
        If DocumentLoadedEvent Is Nothing Then Return 0
        Dim eventArgs = New DocumentLoadedEventArgs(Me._swApp, docTitle, docPath)
        RaiseEvent DocumentLoaded(Me, eventArgs)
        Return 0
    End Function

    Private Function DocumentPreOpenHandler(fileName As String) As Integer
        If DocumentOpeningEvent Is Nothing Then Return 0
        Dim eventArgs = New DocumentOpeningEventArgs(fileName)
        RaiseEvent DocumentOpening(Me, eventArgs)
        ' If a subscriber sets Cancel to True, the handler returns 1 to the application instead of
        ' 0.
        Return If(eventArgs.Cancel, 1, 0)
    End Function

    Private Function DocumentOpenHandler(fileName As String) As Integer
        If DocumentOpenedEvent Is Nothing Then Return 0
        Dim eventArgs = New DocumentOpenedEventArgs(Me._swApp, fileName)
        RaiseEvent DocumentOpened(Me, eventArgs)
        Return 0
    End Function

    Private Function FileNewHandler(model As Object, documentType As Integer, templateName As String) As Integer
        If NewDocumentOpenedEvent Is Nothing Then
            ' Release the COM reference to the new model when no subscriber will receive it.
            Marshal.ReleaseComObject(model)
            Return 0
        End If
        ' The raw integer document type is cast to swDocumentTypes_e without any range check.
        Dim eventArgs = New NewDocumentOpenedEventArgs(Me._swApp, DirectCast(model, ModelDoc2), CType(documentType, swDocumentTypes_e), templateName)
        RaiseEvent NewDocumentOpened(Me, eventArgs)
        ' Release the model only if no subscriber read it through the arguments; once it has been
        ' read, the reference stays alive for the code that read it.
        If Not eventArgs.WasModelAccessed Then
            Marshal.ReleaseComObject(model)
        End If
        Return 0
    End Function

    Private Function FileNewPreHandler(documentType As Integer, templateName As String) As Integer
        If NewDocumentOpeningEvent Is Nothing Then Return 0
        Dim eventArgs = New NewDocumentOpeningEventArgs(CType(documentType, swDocumentTypes_e), templateName)
        RaiseEvent NewDocumentOpening(Me, eventArgs)
        ' Cancel maps to 1 here as well, so any subscriber can veto creating the new document.
        Return If(eventArgs.Cancel, 1, 0)
    End Function

    Private Function BeginTranslationHandler(fileName As String, options As Integer) As Integer
        If DocumentTranslatingEvent Is Nothing Then Return 0
        Dim eventArgs = New FileTranslationEventArgs(fileName, CType(options, swTranslationNotifyOptions_e))
        RaiseEvent DocumentTranslating(Me, eventArgs)
        Return 0
    End Function

    Private Function EndTranslationHandler(fileName As String, options As Integer) As Integer
        If DocumentTranslatedEvent Is Nothing Then Return 0
        Dim eventArgs = New FileTranslationEventArgs(fileName, CType(options, swTranslationNotifyOptions_e))
        RaiseEvent DocumentTranslated(Me, eventArgs)
        Return 0
    End Function

    Private Sub AppDisposingHandler(sender As Object, e As EventArgs) Handles _swApp.Disposing
        ' Stops further notifications from reaching this handler once the application wrapper is
        ' going away.
        DettachEvents()
    End Sub

#End Region

End Class
End Namespace
