' Wraps a SolidWorks application COM object behind ISWApplication, either by attaching to a
' running instance through a lazily created shared singleton or by starting a new one. It hands
' out one cached SWDocument per ModelDoc2, so lookups by path, by title, by enumeration and by
' activation all return the same wrapper. The private integer-returning handler functions turn
' their arguments into .NET events; those event args can cancel an open or substitute a file path,
' which is then passed back to SolidWorks. The active document is cached until a change
' notification arrives or its wrapper disposes. Disposal raises Disposing, releases the document
' cache, the handler list and the COM reference, and then raises Disposed. The shared singleton is
' cleared through its Disposing event and is also disposed on application exit or domain unload.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.SolidWorks.Managed.Events
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Managed
    Partial Public Class SWApplication
        Implements ISWApplication, IDisposable
        ''' <summary>
        ''' The <see cref="SldWorks"/> instance that acts as the application for
        ''' <see cref="ISWDocument"/>
        ''' </summary>
        Private _application As SldWorks
        ''' <summary>
        ''' References to all <see cref="ModelDoc2"/> that are currently known by SolidWorks
        ''' </summary>
        Private _knownDocuments As New DocumentDictionary

        ''' <summary>
        ''' Cached wrapper for the document SolidWorks reports as active. It is only meaningful
        ''' while _activeDocRead is True, and it may legitimately be Nothing when no document is
        ''' active.
        ''' </summary>
        Private _activeDoc As ISWDocument
        ''' <summary>
        ''' Separates 'not yet read' from 'read and found nothing', so a Nothing active document is
        ''' cached too instead of SolidWorks being queried on every access. UnsetActiveDoc clears
        ''' it.
        ''' </summary>
        Private _activeDocRead As Boolean
        ''' <summary>
        ''' WithEvents makes the Handles clause on _instance_Disposing follow whatever object is
        ''' assigned here, so assigning Nothing also stops listening to the old instance's Disposing
        ''' event.
        ''' </summary>
        Private Shared WithEvents _instance As SWApplication
        ''' <summary>
        ''' ProgID passed to MarshalUtils.GetActiveObject to find an already running SolidWorks.
        ''' </summary>
        Private Const _solidWorksProgId As String = "SldWorks.Application"

#Region "C'Tor & Factories"
        ''' <summary>
        ''' Singleton instance for easier usage
        ''' </summary>
        Public Shared ReadOnly Property Instance As ISWApplication
            Get
                ' Created on first access by attaching to a running SolidWorks; if none is found,
                ' Nothing is returned and a later access tries again. The exit and unload hooks
                ' release the singleton's COM reference when the process or domain goes away.
                If _instance Is Nothing Then
                    _instance = SWApplication.GetActiveApplication
                    AddHandler System.Windows.Forms.Application.ApplicationExit, AddressOf ApplicationExitHandler
                    AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf DomainUnloadHandler
                End If
                Return _instance
            End Get
        End Property

        ''' <summary>
        ''' Ensure that the app is closed on exit
        ''' </summary>
        Private Shared Sub ApplicationExitHandler(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Dispose raises Disposing, whose handler already clears _instance and removes both
            ' hooks. The assignment afterwards still leaves the field Nothing when the instance
            ' was already disposed, because in that case Dispose raises nothing.
            If _instance IsNot Nothing Then
                _instance.Dispose()
                _instance = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Ensure that the app is closed on domain unload
        ''' </summary>
        Private Shared Sub DomainUnloadHandler(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Same sequence as ApplicationExitHandler, for hosts that unload the AppDomain without
            ' a Windows Forms exit.
            If _instance IsNot Nothing Then
                _instance.Dispose()
                _instance = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Ensure that the singleton is properly disposed
        ''' </summary>
        Private Shared Sub _instance_Disposing(ByVal sender As Object, ByVal e As System.EventArgs) Handles _instance.Disposing
            ' Runs for any disposal of the singleton, including disposal started by Close or by
            ' ApplicationDestroyHandler, so Instance builds a fresh wrapper on its next access.
            _instance = Nothing
            RemoveHandler System.Windows.Forms.Application.ApplicationExit, AddressOf ApplicationExitHandler
            RemoveHandler AppDomain.CurrentDomain.DomainUnload, AddressOf DomainUnloadHandler
        End Sub

        ''' <summary>
        ''' Initialize a new instance of <see cref="SWApplication"/> over given <paramref name="application"/>
        ''' </summary>
        ''' <param name="application">The <see cref="SldWorks"/> instance to wrap</param>
        Public Sub New(ByVal application As SldWorks)
            ' Dispose later releases this reference with Marshal.ReleaseComObject, so the wrapper
            ' takes over the object passed in.
            _application = application

            ' Every construction path reaches this line, because the other constructor and
            ' GetActiveApplication both chain into this constructor.
            AttachEvents()
        End Sub

        ''' <summary>
        ''' C'Tor
        ''' </summary>
        ''' <param name="applicationVisible">Determines whether the application should be visible</param>
        ''' <param name="closeOnExit">Determines whether the application should exit with this .net instance</param>
        Public Sub New(ByVal applicationVisible As Boolean, ByVal closeOnExit As Boolean)
            ' Creates a new SolidWorks COM object instead of attaching to a running one as
            ' GetActiveApplication does. The flags below are applied after the chained constructor
            ' has already attached events.
            Me.New(New SldWorksClass)

            If Not closeOnExit Then
                ' Let the app control by the .net instance if it is independent
                _application.UserControl = True
            Else
                ' Let the app control the .net instance if it is closed on disposal
                _application.UserControlBackground = True
            End If

            ' Visibility is only switched on, never forced off, so passing False leaves SolidWorks
            ' at its own default.
            If applicationVisible Then
                _application.Visible = True
            End If
        End Sub
#End Region

        ''' <inheritdoc />
        Public ReadOnly Property ActiveDocument As ISWDocument Implements ISWApplication.ActiveDocument
            Get
                ' Reads the active document lazily, once. ActiveModelDocChangeHandler and the
                ' active document's Disposing event reset the flag, so the next read picks up the
                ' current state.
                If Not _activeDocRead Then
                    SetActiveDoc()
                End If

                Return _activeDoc
            End Get
        End Property

        ''' <inheritdoc />
        Public ReadOnly Property Swx As SldWorks Implements ISWApplication.Swx
            Get
                Return _application
            End Get
        End Property

        ''' <summary>
        ''' Diagnostic string built from the document cache's CountValid and Count, for example "3 /
        ''' 5".
        ''' </summary>
        Public Function GetKnownDocumentCountTest() As String
            Return String.Format("{0} / {1}", _knownDocuments.CountValid, _knownDocuments.Count)
        End Function

        ''' <inheritdoc />
        Public Function GetDocument(path As String) As ISWDocument Implements ISWApplication.GetDocument
            ' Only searches documents already open in SolidWorks, via GetOpenDocumentByName, and
            ' does not open the file; it returns Nothing when the file is not open. A null or
            ' empty path throws instead of returning Nothing.
            If String.IsNullOrEmpty(path) Then Throw New ArgumentNullException(NameOf(path))
            Dim model As ModelDoc2 = _application.GetOpenDocumentByName(path)
            If model IsNot Nothing Then Return GetDocument(model)
            Return Nothing
        End Function

        ''' <inheritdoc />
        Public Function GetDocumentByTitle(titleOrFileName As String) As ISWDocument Implements ISWApplication.GetDocumentByTitle
            ' Works like GetDocument(path) but matches by title or file name through
            ' GetOpenDocument, again without opening anything.
            If String.IsNullOrEmpty(titleOrFileName) Then Throw New ArgumentNullException(NameOf(titleOrFileName))
            Dim model As ModelDoc2 = _application.GetOpenDocument(titleOrFileName)
            If model IsNot Nothing Then Return GetDocument(model)
            Return Nothing
        End Function

        ''' <summary>
        ''' Keeps one SWDocument per ModelDoc2 key in _knownDocuments, so every lookup method here
        ''' returns the same wrapper instance. The caller hands over its reference to model: a new
        ''' wrapper keeps it, while for a known document the surplus reference is released because
        ''' the cached wrapper already holds one.
        ''' </summary>
        Public Function GetDocument(ByVal model As ModelDoc2) As ISWDocument Implements ISWApplication.GetDocument
            ' This is special - to receive the already opened model
            Dim result As SWDocument = Nothing
            If Not _knownDocuments.TryGetValue(model, result) Then
                result = SWDocument.Create(Me, model)
                _knownDocuments.Add(model, result)
            Else
                ' The Document already exists, the ComObject received is "too much"
                Marshal.ReleaseComObject(model)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Checks the path locally first, so a missing file throws FileNotFoundException with a
        ''' localized message instead of producing a SolidWorks load error.
        ''' </summary>
        Public Function Open(path As String, openReadOnly As Boolean) As ISWDocument Implements ISWApplication.Open
            ' Ensure whether the File exists
            If String.IsNullOrEmpty(path) Then Throw New ArgumentNullException(NameOf(path))
            If Not File.Exists(path) Then Throw New FileNotFoundException(String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksOpenFileNotFound, path))

            ' Open the file per SolidWorks API
            Dim Errors As swFileLoadError_e = 0
            Dim Warnings As swFileLoadWarning_e = 0
            ' The document type comes from SolidDocument.GetDocumentType(path). Errors and
            ' Warnings start at zero and are filled in by OpenDoc6 through its ByRef arguments.
            Dim DocumentType As Integer = SolidDocument.GetDocumentType(path)
            ' Silent is always set, and the read-only bit is OR-ed in only on request; for
            ' example, openReadOnly = False gives Silent Or 0, which is just Silent. The empty
            ' string is passed as the configuration name.
            Dim Model As ModelDoc2 = _application.OpenDoc6(path, DocumentType, swOpenDocOptions_e.swOpenDocOptions_Silent Or If(openReadOnly, CInt(swOpenDocOptions_e.swOpenDocOptions_ReadOnly), 0), String.Empty, Errors, Warnings)
            ' A Nothing model is the only failure signal here, and the error and warning codes
            ' travel with the exception so callers can tell why the open failed.
            If Model Is Nothing Then Throw New SolidWorksOpenException(path, Errors, Warnings)

            ' return the ISWDocument instance
            Return GetDocument(Model)
        End Function

        ''' <summary>
        ''' ExitApp has to run before Dispose, because Dispose releases _application and sets it to
        ''' Nothing.
        ''' </summary>
        Public Sub Close()
            ' Ensure the file lock is removed in SolidWorks
            DettachEvents()
            _application.ExitApp()
            ' Dispose the instance
            Dispose()
        End Sub

        ''' <summary>
        ''' Maps directly onto SldWorks.CommandInProgress and stores no value of its own, so a read
        ''' reflects whatever SolidWorks currently reports.
        ''' </summary>
        Public Property OutOfProcessMode As Boolean Implements ISWApplication.OutOfProcessMode
            Get
                Return _application.CommandInProgress
            End Get
            Set(value As Boolean)
                _application.CommandInProgress = value
            End Set
        End Property

#Region "Utility Functions"
        ''' <summary>
        ''' Gets a <see cref="SWApplication"/> from an active SolidWorks instance
        ''' </summary>
        ''' <returns>A <see cref="SWApplication"/> instance or null if no active SolidWorks instance can be retrieved</returns>
        Public Shared Function GetActiveApplication() As SWApplication
            ' When MarshalUtils.GetActiveObject yields Nothing, no wrapper is created and Nothing
            ' is returned, which Instance passes on to its callers.
            Dim app As SldWorks = MarshalUtils.GetActiveObject(_solidWorksProgId)
            If app IsNot Nothing Then Return New SWApplication(app)
            Return Nothing
        End Function
#End Region

#Region "IDisposable"
        ''' <summary>
        ''' Going through GetDocument makes the active document the same wrapper that callers get
        ''' from GetDocument or EnumerateDocuments. Subscribing to its Disposing event lets a
        ''' disposed wrapper drop out of this cache.
        ''' </summary>
        Private Sub SetActiveDoc()
            Dim acitveModel As ModelDoc2 = _application.ActiveDoc
            If acitveModel IsNot Nothing Then
                _activeDoc = GetDocument(acitveModel)
                AddHandler _activeDoc.Disposing, AddressOf ActiveDocDisposingHandler
            Else
                _activeDoc = Nothing
            End If

            _activeDocRead = True
        End Sub

        ''' <summary>
        ''' The handler is removed before the reference is dropped, so the old document no longer
        ''' calls back here. Resetting the flag then forces the next ActiveDocument read to query
        ''' SolidWorks again.
        ''' </summary>
        Private Sub UnsetActiveDoc()
            If _activeDoc IsNot Nothing Then
                RemoveHandler _activeDoc.Disposing, AddressOf ActiveDocDisposingHandler
                _activeDoc = Nothing
            End If

            _activeDocRead = False
        End Sub
#End Region

#Region "Events"
        ''' <summary>
        ''' Occurs when the application is about to exit
        ''' </summary>
        Public Event Disposing As EventHandler(Of EventArgs) Implements ISWApplication.Disposing

        ''' <summary>
        ''' Raises the <see cref="Disposing"/>
        ''' </summary>
        Protected Overridable Sub OnDisposing(ByVal e As EventArgs)
            RaiseEvent Disposing(Me, e)
        End Sub

        ''' <summary>
        ''' Occurs when the application has exited
        ''' </summary>
        Public Event Disposed As EventHandler(Of EventArgs) Implements ISWApplication.Disposed

        ''' <summary>
        ''' Raises the <see cref="Disposed"/>
        ''' </summary>
        Protected Overridable Sub OnDisposed(ByVal e As EventArgs)
            RaiseEvent Disposed(Me, e)
        End Sub

        ''' <summary>
        ''' Occurrs when the Active Document Changes
        ''' </summary>
        Public Event ActiveDocumentChanged As EventHandler(Of EventArgs) Implements ISWApplication.ActiveDocumentChanged

        ''' <summary>
        ''' Occurs when a document is about to be opened in SolidWorks
        ''' </summary>
        Public Custom Event DocumentOpening As EventHandler(Of DocumentOpeningEventArgs)
            AddHandler(value As EventHandler(Of DocumentOpeningEventArgs))
                ' These custom events keep their delegates in _eventHandlers under a string key.
                ' EventHandlerList compares keys by reference, and equal string literals are
                ' interned, so the add, remove and raise accessors of one event find the same
                ' entry as long as they use the same literal.
                _eventHandlers.AddHandler("DocumentOpening", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DocumentOpeningEventArgs))
                _eventHandlers.RemoveHandler("DocumentOpening", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DocumentOpeningEventArgs)
                ' The indexer yields Nothing when no handler was ever added. The combined delegate
                ' is invoked with Me as sender, whatever sender argument was passed.
                Dim handler As EventHandler(Of DocumentOpeningEventArgs) = CType(_eventHandlers("DocumentOpening"), EventHandler(Of DocumentOpeningEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a document was opened in SolidWorks
        ''' </summary>
        Public Custom Event DocumentOpened As EventHandler(Of DocumentOpenedEventArgs) Implements ISWApplication.DocumentOpened
            AddHandler(value As EventHandler(Of DocumentOpenedEventArgs))
                _eventHandlers.AddHandler("DocumentOpened", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DocumentOpenedEventArgs))
                _eventHandlers.RemoveHandler("DocumentOpened", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DocumentOpenedEventArgs)
                Dim handler As EventHandler(Of DocumentOpenedEventArgs) = CType(_eventHandlers("DocumentOpened"), EventHandler(Of DocumentOpenedEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a document was loaded in SolidWorks
        ''' </summary>
        Public Custom Event DocumentLoaded As EventHandler(Of DocumentLoadedEventArgs)
            AddHandler(value As EventHandler(Of DocumentLoadedEventArgs))
                _eventHandlers.AddHandler("DocumentLoaded", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of DocumentLoadedEventArgs))
                _eventHandlers.RemoveHandler("DocumentLoaded", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As DocumentLoadedEventArgs)
                Dim handler As EventHandler(Of DocumentLoadedEventArgs) = CType(_eventHandlers("DocumentLoaded"), EventHandler(Of DocumentLoadedEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a new document is about to be opened in SolidWorks
        ''' </summary>
        Public Custom Event NewDocumentOpening As EventHandler(Of NewDocumentOpeningEventArgs)
            AddHandler(value As EventHandler(Of NewDocumentOpeningEventArgs))
                _eventHandlers.AddHandler("NewDocumentOpening", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of NewDocumentOpeningEventArgs))
                _eventHandlers.RemoveHandler("NewDocumentOpening", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As NewDocumentOpeningEventArgs)
                Dim handler As EventHandler(Of NewDocumentOpeningEventArgs) = CType(_eventHandlers("NewDocumentOpening"), EventHandler(Of NewDocumentOpeningEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when a new document was opened in SolidWorks
        ''' </summary>
        Public Custom Event NewDocumentOpened As EventHandler(Of NewDocumentOpenedEventArgs)
            AddHandler(value As EventHandler(Of NewDocumentOpenedEventArgs))
                _eventHandlers.AddHandler("NewDocumentOpened", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of NewDocumentOpenedEventArgs))
                _eventHandlers.RemoveHandler("NewDocumentOpened", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As NewDocumentOpenedEventArgs)
                Dim handler As EventHandler(Of NewDocumentOpenedEventArgs) = CType(_eventHandlers("NewDocumentOpened"), EventHandler(Of NewDocumentOpenedEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when SolidWorks cannot find a referenced file
        ''' </summary>
        Public Custom Event ReferenceNotFound As EventHandler(Of ReferenceNotFoundEventArgs)
            AddHandler(value As EventHandler(Of ReferenceNotFoundEventArgs))
                _eventHandlers.AddHandler("ReferenceNoutFound", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of ReferenceNotFoundEventArgs))
                _eventHandlers.RemoveHandler("ReferenceNoutFound", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As ReferenceNotFoundEventArgs)
                Dim handler As EventHandler(Of ReferenceNotFoundEventArgs) = CType(_eventHandlers("ReferenceNoutFound"), EventHandler(Of ReferenceNotFoundEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Occurs when SolidWorks is prompting for a file name when attempting to open 
        ''' or save a file using the Open dialog
        ''' </summary>
        Public Custom Event PromptingForFileName As EventHandler(Of PromptFileNameEventArgs)
            AddHandler(value As EventHandler(Of PromptFileNameEventArgs))
                _eventHandlers.AddHandler("PromptingForFileName", value)
            End AddHandler
            RemoveHandler(value As EventHandler(Of PromptFileNameEventArgs))
                _eventHandlers.RemoveHandler("PromptingForFileName", value)
            End RemoveHandler
            RaiseEvent(sender As Object, e As PromptFileNameEventArgs)
                Dim handler As EventHandler(Of PromptFileNameEventArgs) = CType(_eventHandlers("PromptingForFileName"), EventHandler(Of PromptFileNameEventArgs))
                If handler IsNot Nothing Then handler.Invoke(Me, e)
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Wraps the title and path in DocumentLoadedEventArgs and always returns 0, so subscribers
        ''' cannot change the outcome.
        ''' </summary>
        Private Function DocumentLoadHandler(ByVal title As String, ByVal path As String) As Integer
            Dim e As New DocumentLoadedEventArgs(Me, title, path)
            RaiseEvent DocumentLoaded(Me, e)
            Return 0
        End Function

        ''' <summary>
        ''' The value left in e.Cancel after all subscribers have run decides the result: True
        ''' returns 1 and False returns 0, since every subscriber shares the same args object.
        ''' </summary>
        Private Function FileOpenPreHandler(ByVal fileName As String) As Integer
            Dim e As New DocumentOpeningEventArgs(fileName)
            RaiseEvent DocumentOpening(Me, e)

            If e.Cancel Then
                Return 1
            Else
                Return 0
            End If

        End Function

        ''' <summary>
        ''' Notification only; it always returns 0.
        ''' </summary>
        Private Function FileOpenPostHandler(ByVal fileName As String) As Integer
            Dim e As New DocumentOpenedEventArgs(Me, fileName)
            RaiseEvent DocumentOpened(Me, e)
            Return 0
        End Function

        ''' <summary>
        ''' docType is cast to swDocumentTypes_e as given. As in FileOpenPreHandler, the final
        ''' e.Cancel value becomes 1 or 0.
        ''' </summary>
        Private Function FileNewPreHandler(ByVal docType As Integer, ByVal template As String) As Integer
            Dim e As New NewDocumentOpeningEventArgs(CType(docType, swDocumentTypes_e), template)
            RaiseEvent NewDocumentOpening(Me, e)
            If e.Cancel Then
                Return 1
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' The new model goes into the event args. If WasModelAccessed reports False after the
        ''' event, the COM reference is released here; otherwise it is left unreleased.
        ''' </summary>
        Private Function FileNew2Handler(ByVal newDoc As Object, ByVal docType As Integer, ByVal template As String) As Integer
            Dim e As New NewDocumentOpenedEventArgs(Me, CType(newDoc, ModelDoc2), CType(docType, swDocumentTypes_e), template)
            RaiseEvent NewDocumentOpened(Me, e)
            If Not e.WasModelAccessed Then Marshal.ReleaseComObject(newDoc)
            Return 0
        End Function

        ''' <summary>
        ''' Subscribers may replace e.Path. If it still equals fileName, 0 is returned; otherwise
        ''' the new path goes to SetMissingReferencePathName and 1 is returned. For example,
        ''' changing old\part.sldprt to new\part.sldprt sends the new path and returns 1.
        ''' </summary>
        Private Function ReferenceNotFoundHandler(ByVal fileName As String) As Integer
            Dim e As New ReferenceNotFoundEventArgs(fileName)
            RaiseEvent ReferenceNotFound(Me, e)

            If e.Path = fileName Then
                Return 0
            Else
                _application.SetMissingReferencePathName(e.Path)
                Return 1
            End If
        End Function

        ''' <summary>
        ''' The integer arguments are cast to their enums, then the same replace-path rule applies:
        ''' SetPromptFilename receives e.Path, and 1 is returned only when e.Path differs from
        ''' suggestedFileName.
        ''' </summary>
        Private Function PromptForFilenameHandler(ByVal openOrSave As Integer, ByVal suggestedFileName As String, ByVal docType As Integer, ByVal cause As Integer) As Integer
            Dim e As New PromptFileNameEventArgs(CType(openOrSave, PromptFileNameMode), suggestedFileName, CType(docType, swDocumentTypes_e), CType(cause, swPrompForFilenameCause_e))
            RaiseEvent PromptingForFileName(Me, e)

            If e.Path = suggestedFileName Then
                Return 0
            Else
                _application.SetPromptFilename(e.Path)
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Keeps ActiveDocument from returning a wrapper that has already been disposed.
        ''' </summary>
        Private Sub ActiveDocDisposingHandler(sender As Object, e As EventArgs)
            UnsetActiveDoc()
        End Sub

        ''' <summary>
        ''' The cache is cleared before ActiveDocumentChanged is raised, so subscribers reading
        ''' ActiveDocument get the newly active document rather than the previous one.
        ''' </summary>
        Private Function ActiveModelDocChangeHandler() As Integer
            UnsetActiveDoc()
            RaiseEvent ActiveDocumentChanged(Me, EventArgs.Empty)
            Return 0
        End Function

        ''' <summary>
        ''' Disposes this wrapper, which for the shared instance also clears Instance through the
        ''' Disposing handler.
        ''' </summary>
        Private Function ApplicationDestroyHandler() As Integer
            Dispose()
            Return 0
        End Function
#End Region

#Region "Properties"
        ''' <summary>
        ''' Cached main-window handle; IntPtr.Zero means it has not been fetched yet.
        ''' </summary>
        Private _handle As IntPtr
        ''' <inheritdoc />
        ''' <summary>
        ''' Save SolidWorks handle
        ''' </summary>
        Public ReadOnly Property Handle As IntPtr Implements ISWApplication.Handle
            Get
                ' The handle is fetched from the Frame until a nonzero value is cached, so a zero
                ' from GetHWnd is asked for again on the next call. After Dispose, _application is
                ' Nothing, so the last cached handle or zero is returned. The Frame reference is
                ' released at once because only the handle is kept.
                If _handle = IntPtr.Zero AndAlso _application IsNot Nothing Then
                    Dim swFrame As Frame = _application.Frame
                    _handle = swFrame.GetHWnd
                    Marshal.ReleaseComObject(swFrame)
                End If
                Return _handle
            End Get
        End Property

        ''' <inheritdoc />
        Public Function GetPreference(preference As swUserPreferenceDoubleValue_e) As Double Implements ISWApplication.GetPreference
            ' The GetPreference and SetPreference overloads each pass straight through to the
            ' matching SldWorks user-preference call, selected by the enum type of the argument.
            Return _application.GetUserPreferenceDoubleValue(preference)
        End Function

        ''' <inheritdoc />
        Public Function GetPreference(preference As swUserPreferenceIntegerValue_e) As Integer Implements ISWApplication.GetPreference
            Return _application.GetUserPreferenceIntegerValue(preference)
        End Function

        ''' <inheritdoc />
        Public Function GetPreference(preference As swUserPreferenceStringValue_e) As String Implements ISWApplication.GetPreference
            Return _application.GetUserPreferenceStringValue(preference)
        End Function

        ''' <inheritdoc />
        Public Function GetPreference(preference As swUserPreferenceToggle_e) As Boolean Implements ISWApplication.GetPreference
            Return _application.GetUserPreferenceToggle(preference)
        End Function

        ''' <inheritdoc />
        Public Function GetPreference(preference As swUserPreferenceStringListValue_e) As IEnumerable(Of String) Implements ISWApplication.GetPreference
            ' SolidWorks returns the list as one string, which is split on LF and CRLF with empty
            ' entries dropped; for example, a CrLf b Lf Lf c yields a, b, c. A lone CR is not a
            ' separator.
            Return _application.GetUserPreferenceStringListValue(preference).Split(New String() {ControlChars.Lf, ControlChars.CrLf}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        ''' <inheritdoc />
        Public Function SetPreference(preference As swUserPreferenceDoubleValue_e, value As Double) As Boolean Implements ISWApplication.SetPreference
            Return _application.SetUserPreferenceDoubleValue(preference, value)
        End Function

        ''' <inheritdoc />
        Public Function SetPreference(preference As swUserPreferenceIntegerValue_e, value As Integer) As Boolean Implements ISWApplication.SetPreference
            Return _application.SetUserPreferenceIntegerValue(preference, value)
        End Function

        ''' <inheritdoc />
        Public Function SetPreference(preference As swUserPreferenceStringValue_e, value As String) As Boolean Implements ISWApplication.SetPreference
            Return _application.SetUserPreferenceStringValue(preference, value)
        End Function

        ''' <inheritdoc />
        Public Sub SetPreference(preference As swUserPreferenceToggle_e, value As Boolean) Implements ISWApplication.SetPreference
            ' Unlike the other setters, this toggle setter returns no success flag.
            _application.SetUserPreferenceToggle(preference, value)
        End Sub

        ''' <inheritdoc />
        Public Sub SetPreference(preference As swUserPreferenceStringListValue_e, value As IEnumerable(Of String)) Implements ISWApplication.SetPreference
            ' Entries are joined with LF, a separator GetPreference splits on, so {A, B} becomes A
            ' Lf B. An empty sequence sends an empty string, while Nothing passes Nothing through
            ' to SolidWorks.
            Dim paths As New StringBuilder
            If value IsNot Nothing Then
                For Each path As String In value
                    If paths.Length > 0 Then paths.Append(ControlChars.Lf)
                    paths.Append(path)
                Next

                _application.SetUserPreferenceStringListValue(preference, paths.ToString)
            Else
                _application.SetUserPreferenceStringListValue(preference, Nothing)
            End If
        End Sub
#End Region

#Region "Interface Implementation"
        ''' <summary>
        ''' Backing store for the custom events. Dispose disposes it right after Disposing has been
        ''' raised.
        ''' </summary>
        Private _eventHandlers As New System.ComponentModel.EventHandlerList

        Private _disposedValue As Boolean ' To detect redundant calls
        ''' <summary>
        ''' Dispose managed resources
        ''' </summary>
        ''' <param name="disposing">Determines whether this is called from dispose</param>
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The _disposedValue guard lets Close, ApplicationDestroyHandler and the shared exit
            ' hooks all call Dispose, while only the first call does the work.
            If Not _disposedValue Then
                If disposing Then
                    ' Disposing is raised first, while the document cache and the COM reference
                    ' still exist, so subscribers such as _instance_Disposing see a fully working
                    ' instance.
                    OnDisposing(EventArgs.Empty)
                    _eventHandlers.Dispose()
                    _knownDocuments.Dispose()
                    ' Events are detached before the COM reference is released and cleared, so
                    ' nothing calls back into a released object.
                    If _application IsNot Nothing Then
                        DettachEvents()
                        Marshal.ReleaseComObject(_application)
                        _application = Nothing
                    End If
                    ' Disposed is an ordinary event that is not stored in _eventHandlers, so it
                    ' still reaches its subscribers after that list has been disposed.
                    OnDisposed(EventArgs.Empty)
                End If
                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Enumerate all Documents
        ''' </summary>
        ''' <param name="includeInvisible">Show Invisible Documents</param>
        ''' <returns>A <see cref="IEnumerable(Of ISWDocument)"/> with all documents</returns>
        Public Iterator Function EnumerateDocuments(includeInvisible As Boolean) As IEnumerable(Of ISWDocument) Implements ISWApplication.EnumerateDocuments
            ' Runs lazily: SolidWorks is first queried when the caller starts iterating, and the
            ' document chain is followed one GetNext at a time. Hidden documents are skipped
            ' unless includeInvisible is True, and their references are released as they are
            ' passed.
            Dim ModelDoc As ModelDoc2 = _application.GetFirstDocument
            Dim doc As ISWDocument
            While ModelDoc IsNot Nothing
                If includeInvisible OrElse ModelDoc.Visible Then
                    doc = GetDocument(ModelDoc)
                    Yield doc
                    ' The next node is taken from the wrapper's Model rather than from ModelDoc,
                    ' because GetDocument releases ModelDoc when the document was already known.
                    ModelDoc = doc.Model.GetNext
                Else
                    ' GetNext is read before the release, since the released reference can no
                    ' longer be used.
                    Dim node As ModelDoc2 = ModelDoc.GetNext
                    Marshal.ReleaseComObject(ModelDoc)
                    ModelDoc = node
                End If
            End While
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Configurable document that also holds its model as an AssemblyDoc and adds assembly-specific
    ''' disposal and graphics behaviour.
    ''' </summary>
    Public Class SWAssembly
        Inherits SWConfigurableDocument
        Implements ISWAssembly

        ''' <summary>
        ''' The <see cref="AssemblyDoc"/> instance represented through this instance
        ''' </summary>
        Private _assembly As AssemblyDoc

        ''' <inheritdoc />
        Public ReadOnly Property Assembly As AssemblyDoc Implements ISWAssembly.Assembly
            Get
                Return _assembly
            End Get
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="SWAssembly"/> class
        ''' </summary>
        ''' <param name="application">The application instance from which this model model was created</param>
        ''' <param name="model">The model that is represented through this document</param>
        Friend Sub New(application As ISWApplication, model As ModelDoc2)
            MyBase.New(application, model)
            ' This is a COM interface cast on the same object, so a model that is not an assembly
            ' makes construction throw InvalidCastException.
            _assembly = CType(model, AssemblyDoc)
        End Sub

#Region "IDisposable"
        ''' <inheritdoc />
        Friend Overrides Function CreateEventWrapper() As DisposeEventWrapper
            ' Overrides the base hook so disposal tracking uses an AssemblyDisposeEventWrapper
            ' built from this model and this document.
            Return New AssemblyDisposeEventWrapper(Model, Me)
        End Function
#End Region

#Region "Methods"
        ''' <inheritdoc />
        ''' <remarks>
        ''' Extends graphics update also suppresses assembly rebuilds (eg. when changing an equation)
        ''' </remarks>
        Public Overrides Sub ToggleGraphicsUpdate(enabled As Boolean)
            ' The base call runs first and assembly rebuilds then follow the same flag, so False
            ' suspends both and True restores both.
            MyBase.ToggleGraphicsUpdate(enabled)
            Assembly.EnableAssemblyRebuild = enabled
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Represents all interactions with a <see cref="ModelDoc2"/> that can be
    ''' configured (openDocumet2Based models)
    ''' </summary>
    Public MustInherit Class SWConfigurableDocument
        Inherits SWDocument
        Implements ISWConfigurableDocument

        ''' <summary>
        ''' Protected and only forwarding to SWDocument, so instances exist only through subclasses
        ''' such as SWAssembly.
        ''' </summary>
        Protected Sub New(application As ISWApplication, model As ModelDoc2)
            MyBase.New(application, model)
        End Sub
    End Class
End Namespace
