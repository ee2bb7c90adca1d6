' Wraps one SolidWorks COM application object, started here, attached from a running instance, or
' passed in, and exposes document lookup, opening, creation, mirroring, closing, saving and
' user-preference access on top of it. Every operation goes through the single _swxApplication
' field: the constructors, CreateInstance and GetActiveApplication set it, Restart replaces it,
' and Dispose releases it only when _disposeSolidApp is set. Model objects fetched just to test or
' activate a document are released at once, while those passed to SolidDocument.Create or
' SolidPart are handed on with a True flag. The class also serves as an IWin32Window over the
' SolidWorks frame, so message boxes and child forms can be owned by it. Default template paths
' are cached per document type in a shared dictionary common to all instances.
Imports System.Collections.Specialized
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Imports Evvovo.Cape.Forms.Interop
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.Util

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Class SolidApplication

    Implements IWin32Window
    Implements IDisposable
    Implements ISolidPreferenceHandler


    ''' <summary>
    ''' Used only by CloseImpl, to record that SolidWorks had to be killed.
    ''' </summary>
    Private Shared ReadOnly _log As log4net.ILog = CapeLog.GetLogger(GetType(SolidApplication))
    ''' <summary>
    ''' Shared template cache filled by GetDocumentTemplate(documentType), and only with non-empty
    ''' results, so a failed lookup is retried on the next call; being Shared, entries outlive
    ''' Restart and Dispose of any instance.
    ''' </summary>
    Private Shared _standardTemplates As _
        New Dictionary(Of swDocumentTypes_e, String)

    ''' <summary>
    ''' The wrapped object changes on Restart and becomes Nothing after Dispose when disposal is
    ''' allowed, so callers should read it again rather than keep it.
    ''' </summary>
    Public ReadOnly Property SldWorks() As SldWorks
        Get
            Return _swxApplication
        End Get
    End Property

    Public ReadOnly Property Size() As Size
        Get
            ' When the frame is maximized the size comes from the native window behind Handle;
            ' otherwise the Frame width and height are used.
            If _swxApplication.FrameState = CInt(swWindowState_e.swWindowMaximized) Then
                Return WindowUtils.GetSize(Handle)
            End If
            Return New Size(_swxApplication.FrameWidth, _swxApplication.FrameHeight)
        End Get
    End Property

    Public ReadOnly Property Location() As Point
        Get
            ' Same split as Size: the native window position when maximized, FrameLeft and
            ' FrameTop otherwise.
            If _swxApplication.FrameState = CInt(swWindowState_e.swWindowMaximized) Then
                Return WindowUtils.GetLocation(Handle)
            End If
            Return New Point(_swxApplication.FrameLeft, _swxApplication.FrameTop)
        End Get
    End Property

#Region "Constructor/Destructor"
    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Evvovo.Cape.SolidWorks.SolidApplication"/> class.
    ''' </summary>
    ''' <param name="applicationVisible"><c>true</c>, if the SolidWorks application is visible.</param>
    ''' <param name="closeOnExit">True if SolidWorks should be closed when the current process terminates. </param>
    Public Sub New(ByVal applicationVisible As Boolean, ByVal closeOnExit As Boolean)
        ' Starts a fresh SolidWorks through the COM class, with disposal allowed and start version
        ' 0, so a later Restart uses the unversioned progID.
        Me.New(New SldWorksClass(), applicationVisible, closeOnExit, True, 0)
    End Sub

    Private Sub New(ByVal swApp As SldWorks, ByVal applicationVisible As Boolean, _
                    ByVal closeOnExit As Boolean, ByVal allowDispose As Boolean, _
                    ByVal startVersion As Integer)
        _swxApplication = swApp
        _disposeSolidApp = allowDispose

        _startVersion = startVersion

        ' With closeOnExit False only UserControl is set and applicationVisible is ignored;
        ' otherwise the instance is put into background user control and made visible only on
        ' request.
        If Not closeOnExit Then
            _swxApplication.UserControl = True

        Else
            _swxApplication.UserControlBackground = True
            If applicationVisible Then
                _swxApplication.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="T:Evvovo.Cape.SolidWorks.SolidApplication"/> class.
    ''' </summary>
    ''' <param name="solidWorksApp">A running SolidWorks instance.</param>
    ''' <param name="allowDispose">Specifies whether Dispose() should release the COM object.</param>
    ''' <exception cref="T:System.ArgumentNullException"><paramref name="solidWorksApp" /> is null</exception>
    Public Sub New(ByVal solidWorksApp As SldWorks, _
                   ByVal allowDispose As Boolean)

        If solidWorksApp Is Nothing Then Throw New ArgumentNullException("solidWorksApp")

        ' This constructor leaves _startVersion at 0, so Restart on an attached instance starts
        ' the unversioned progID.
        _swxApplication = solidWorksApp
        _disposeSolidApp = allowDispose
    End Sub

    Private Shared Function CreateSwApp(ByVal classVersion As Integer) As SldWorks
        Dim progId As Type
        ' Zero or negative gives "SldWorks.Application"; 13 gives "SldWorks.Application.13". If
        ' the progID is not registered, GetTypeFromProgID returns Nothing and
        ' Activator.CreateInstance throws.
        If classVersion <= 0 Then
            progId = Type.GetTypeFromProgID(_solidWorksProgId)
        Else
            progId = Type.GetTypeFromProgID(_solidWorksProgId & String.Format(".{0}", classVersion))
        End If
        Return DirectCast(Activator.CreateInstance(progId), SldWorks)
    End Function

    ''' <summary>
    ''' Creates a new instance of the <see cref="SolidApplication"/> class, starting a new SolidWorks instance.
    ''' </summary>
    ''' <param name="applicationVisible"><c>true</c>, if the SolidWorks application is visible.</param>
    ''' <param name="closeOnExit">True if SolidWorks should be closed when the current process terminates. </param>
    ''' <param name="classVersion">If greater than zero, it is appended as a '.'-separated suffix to the SolidWorks progID,
    ''' e.g. 13 starts 'SldWorks.Application.13'.</param>
    ''' <returns>The newly created SolidApplication.</returns>
    Public Shared Function CreateInstance(Optional ByVal applicationVisible As Boolean = False, _
                                          Optional ByVal closeOnExit As Boolean = True, _
                                          Optional ByVal classVersion As Integer = 0) As SolidApplication
        Dim swApp As SldWorks = CreateSwApp(classVersion)
        ' classVersion is stored as the start version so Restart can recreate the same versioned
        ' server.
        Return New SolidApplication(swApp, applicationVisible, closeOnExit, True, classVersion)
    End Function
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Toggles the visible state of all open documents in SolidWorks.
    ''' </summary>
    ''' <param name="visible"><c>True</c>, if the document(s) should be visible, otherwise <c>false</c>.</param>
    ''' <remarks>This function should be used on startup, if SolidWorks
    ''' is running invisibly, when loading or creating model documents
    ''' is expected.</remarks>
    Public Sub ToggleOpenDocumentsVisible(ByVal visible As Boolean)
        ' Only part, assembly and drawing types are switched; use the ParamArray overload for
        ' other types.
        _swxApplication.DocumentVisible(visible, swDocumentTypes_e.swDocPART)
        _swxApplication.DocumentVisible(visible, swDocumentTypes_e.swDocASSEMBLY)
        _swxApplication.DocumentVisible(visible, swDocumentTypes_e.swDocDRAWING)
    End Sub

    Public Sub ToggleOpenDocumentsVisible(ByVal visible As Boolean, _
                                          ByVal ParamArray documentTypes As swDocumentTypes_e())
        ' An empty documentTypes array changes nothing.
        For Each documentType As swDocumentTypes_e In documentTypes
            _swxApplication.DocumentVisible(visible, CInt(documentType))
        Next
    End Sub

    Public Sub ToggleOutOfProcessMode(ByVal enabled As Boolean)
        ' Maps straight onto CommandInProgress; the flag stays in force until this is called again
        ' with False.
        _swxApplication.CommandInProgress = enabled
    End Sub

    Public Sub SetActiveDocument(ByVal titleOrFileName As String)
        ' An empty string is rejected with the same ArgumentNullException as Nothing.
        If String.IsNullOrEmpty(titleOrFileName) Then _
            Throw New ArgumentNullException("titleOrFileName")

        Dim errors As Integer
        ' The errors output of ActivateDoc2 is cast to swActivateDocError_e only to build the
        ' exception message.
        Dim model As ModelDoc2 = DirectCast(_swxApplication.ActivateDoc2(titleOrFileName, True, _
                                                                         errors), ModelDoc2)
        If model Is Nothing Then
            Throw New SolidWorksException( _
                String.Format(CultureInfo.CurrentUICulture, My.Resources.ExceptionActivateDocFailed, titleOrFileName, CType(errors, swActivateDocError_e)))
        End If

        ' The returned model is needed only to detect failure, so its reference is released
        ' straight away.
        Marshal.ReleaseComObject(model)
    End Sub

    Public Sub SetActiveDocument(ByVal model As ModelDoc2)
        ' model must not be Nothing; activation goes by its title, not by the object.
        SetActiveDocument(model.GetTitle())
    End Sub

    ''' <summary>
    ''' Seleziona il documento specificato.
    ''' </summary>
    ''' <param name="document">The document to activate.</param>
    ''' <example><code> 
    ''' Dim doc As SolidDocument = solid.GetDocument("C:\Temp\Test.SLDPRT") 
    ''' solid.SetActiveDocument(doc)
    ''' </code></example>
    Public Sub SetActiveDocument(ByVal document As SolidDocument)
        ' An empty Path falls back to the Title.
        If Not document.Path = String.Empty Then
            SetActiveDocument(document.Path)
        Else
            SetActiveDocument(document.Title)
        End If
    End Sub

    ''' <summary>
    ''' Ermittelt, ob SolidWorks zu diesem Zeitpunkt ein Dokument als
    ''' <c>ModelDoc2</c> anfordern kann.
    ''' </summary>
    ''' <returns>
    ''' <c>true</c>, wenn ein Dokument aktiv ist, ansonsten <c>false</c>.
    ''' </returns>
    Public Function HasActiveDocument() As Boolean
        ' ActiveDoc hands out a new reference on each read, so it is released at once and the
        ' result describes only the moment of the call.
        Dim model As ModelDoc2 = DirectCast(_swxApplication.ActiveDoc, ModelDoc2)
        Dim hasDoc As Boolean = model IsNot Nothing
        If model IsNot Nothing Then
            Marshal.ReleaseComObject(model)
        End If

        Return hasDoc
    End Function

    ''' <summary>
    ''' Gibt das aktuell aktivierte Dokument zurück.
    ''' </summary>
    ''' <returns>Die Instanz eines entsprechenden Dokumenten-Objekts.</returns>
    Public Function GetDocument() As SolidDocument
        Dim model As ModelDoc2 = GetModel()
        If model IsNot Nothing Then
            ' Nothing is returned when no document is active.
            Return SolidDocument.Create(model, True)
        End If
        Return Nothing
    End Function

    Public Function GetDocument(ByVal fullPath As String) As SolidDocument
        Dim model As ModelDoc2 = GetModel(fullPath)
        If model IsNot Nothing Then
            Return SolidDocument.Create(model, True)
        End If
        Return Nothing
    End Function

    Public Function GetModel() As ModelDoc2
        ' Unlike HasActiveDocument, the reference is returned unreleased; the caller owns it.
        Return DirectCast(_swxApplication.ActiveDoc, ModelDoc2)
    End Function

    Public Function GetModel(ByVal fullPath As String) As ModelDoc2
        If String.IsNullOrEmpty(fullPath) Then _
            Throw New ArgumentNullException("fullPath")
        ' Looks the document up among open documents by name; Nothing means it is not open, the
        ' file is not loaded by this call.
        Return DirectCast(_swxApplication.GetOpenDocumentByName(fullPath), ModelDoc2)
    End Function

    Public Function GetDocumentByTitle(ByVal titleOrFileName As String) As SolidDocument
        If String.IsNullOrEmpty(titleOrFileName) Then _
            Throw New ArgumentNullException("titleOrFileName")
        ' Matches open documents by title or file name; Nothing is returned when none matches.
        Dim model As ModelDoc2 = _swxApplication.GetOpenDocument(titleOrFileName)
        If model IsNot Nothing Then
            Return SolidDocument.Create(model, True)
        End If
        Return Nothing
    End Function

    Public Function GetAllDocuments() As IList(Of SolidDocument)
        Return GetAllDocuments(False)
    End Function

    Public Function GetAllDocuments(ByVal onlyVisibleDocuments As Boolean) As IList(Of SolidDocument)
        Dim result As List(Of SolidDocument) = New List(Of SolidDocument)()
        ' Walks the open documents as a linked list from GetFirstDocument through GetNext until
        ' Nothing.
        Dim doc As ModelDoc2 = DirectCast(_swxApplication.GetFirstDocument(), ModelDoc2)
        While doc IsNot Nothing
            ' With onlyVisibleDocuments False every document is wrapped; otherwise hidden ones are
            ' skipped.
            If Not onlyVisibleDocuments OrElse doc.Visible() Then
                result.Add(SolidDocument.Create(doc, True))
                ' A wrapped document is handed to SolidDocument and not released here.
                Dim nextDoc As ModelDoc2 = DirectCast(doc.GetNext(), ModelDoc2)
                doc = nextDoc
                nextDoc = Nothing
            Else
                ' GetNext must be called before the release, because the released reference can no
                ' longer be used to reach the next document.
                Dim nextDoc As ModelDoc2 = DirectCast(doc.GetNext(), ModelDoc2)
                Marshal.ReleaseComObject(doc)
                doc = nextDoc
                nextDoc = Nothing
            End If
        End While
        Return result
    End Function

    Public Function OpenDocument(ByVal path As String) As SolidDocument
        Return OpenDocument(path, False)
    End Function

    Public Function OpenDocument(ByVal path As String, ByVal openReadOnly As Boolean) As SolidDocument
        ' Silent is always set; openReadOnly True gives Silent Or ReadOnly.
        Dim options As swOpenDocOptions_e = swOpenDocOptions_e.swOpenDocOptions_Silent
        If openReadOnly Then _
            options = options Or swOpenDocOptions_e.swOpenDocOptions_ReadOnly
        Return OpenDocument(path, options)
    End Function

    Public Function OpenDocument(ByVal path As String, _
                                 ByVal options As swOpenDocOptions_e) As SolidDocument
        If String.IsNullOrEmpty(path) Then _
            Throw New ArgumentNullException("path")
        ' Checking the file first gives a FileNotFoundException with a localized message instead
        ' of a SolidWorks load error code.
        If Not File.Exists(path) Then
            Throw New FileNotFoundException( _
                String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksOpenFileNotFound, path))
        End If

        Dim errors As Integer
        Dim warnings As Integer
        ' The document type passed to OpenDoc6 comes from the file extension via
        ' SolidDocument.GetDocumentType, and the configuration name is left empty.
        Dim model As ModelDoc2 = _swxApplication.OpenDoc6(path, _
                                                         CInt(SolidDocument.GetDocumentType(path)), _
                                                         options, _
                                                         String.Empty, errors, warnings)
        If model Is Nothing Then
            ' The integer error and warning outputs are cast to their enums for both the event and
            ' the exception.
            Dim [error] As swFileLoadError_e = CType(errors, swFileLoadError_e)
            Dim warning As swFileLoadWarning_e = CType(warnings, swFileLoadWarning_e)

            Dim args As New OpenFailedEventArgs(path, options, [error], warning)
            ' Handlers see the failure first; setting Handled makes this method return Nothing
            ' instead of throwing, so callers must expect Nothing then.
            OnOpenFailed(args)
            If Not args.Handled Then
                Throw New SolidWorksOpenException(path, [error], _
                                                     warning)
            Else
                Return Nothing
            End If

        End If
        Return SolidDocument.Create(model, True)
    End Function

    Public Function GetDocumentTemplate(ByVal templateFileName As String) As String
        If String.IsNullOrEmpty(templateFileName) Then _
            Throw New ArgumentNullException("templateFileName")

        ' The preference is a semicolon-separated list of template folders, searched in order; the
        ' first existing file wins and Nothing means none matched or the list was empty.
        Dim pathes As String = GetPreference(swUserPreferenceStringValue_e.swFileLocationsDocumentTemplates)
        If Not String.IsNullOrEmpty(pathes) Then
            For Each p As String In pathes.Split(";"c)
                Dim result As String
                ' A rooted templateFileName is returned unchanged by Path.Combine, and an empty
                ' list entry leaves the name relative to the current directory.
                result = Path.Combine(p, templateFileName)
                If File.Exists(result) Then
                    Return result
                End If
                ' A name holding a directory part is also tried against the parent folder: with
                ' folders "C:\T\Parts;D:\X" and name "Parts\a.prtdot" the tries are
                ' C:\T\Parts\Parts\a.prtdot, C:\T\Parts\a.prtdot, D:\X\Parts\a.prtdot and
                ' D:\Parts\a.prtdot.
                If templateFileName.Contains(Path.DirectorySeparatorChar) OrElse _
                        templateFileName.Contains(Path.AltDirectorySeparatorChar) Then
                    Dim dirName As String = Path.GetDirectoryName(p)
                    ' GetDirectoryName returns Nothing for a root folder such as "C:\", which has
                    ' no parent to try.
                    If dirName IsNot Nothing Then
                        result = Path.Combine(dirName, templateFileName)
                        If File.Exists(result) Then
                            Return result
                        End If
                    End If
                End If
            Next
            Return Nothing
        Else
            Return Nothing
        End If
    End Function


    <Obsolete("Use GetDocumentTemplate() instead.")> _
    Public Function GetDocumentTemplateByDocumentType(ByVal documentType As swDocumentTypes_e) As String
        ' Forwards to the document-type overload, cache included.
        Return GetDocumentTemplate(documentType)
    End Function

    ''' <summary>
    ''' Lookup order is the shared cache, then the default template preference for the type, then
    ''' asking SolidWorks directly.
    ''' </summary>
    Public Function GetDocumentTemplate(ByVal documentType As swDocumentTypes_e) As String
        Dim result As String = Nothing
        If _standardTemplates.TryGetValue(documentType, result) Then
            Return result
        End If

        Select Case documentType
            Case swDocumentTypes_e.swDocPART
                result = GetPreference(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            Case swDocumentTypes_e.swDocASSEMBLY
                result = GetPreference(swUserPreferenceStringValue_e.swDefaultTemplateAssembly)
            Case swDocumentTypes_e.swDocDRAWING
                result = GetPreference(swUserPreferenceStringValue_e.swDefaultTemplateDrawing)
            ' Only part, assembly and drawing are supported; any other type throws before any
            ' lookup and is never cached.
            Case Else
                Throw New ArgumentException( _
                    "Cannot determine template for this documenttype: " & CInt(documentType), "documentType")
        End Select

        If String.IsNullOrEmpty(result) Then
            ' Toggle preference 111 is switched on only around the direct query and switched back
            ' off in Finally, even when the query throws; if it was already on it is left
            ' untouched.
            If Not GetPreference(CType(111, swUserPreferenceToggle_e)) Then
                SetPreference(CType(111, swUserPreferenceToggle_e), True)
                Try
                    result = _swxApplication.GetDocumentTemplate(CInt(documentType), _
                                                                 String.Empty, _
                                                                 0, 0, _
                                                                 0)
                Finally
                    SetPreference(CType(111, swUserPreferenceToggle_e), False)
                End Try
            Else
                result = _swxApplication.GetDocumentTemplate(CInt(documentType), _
                                                             String.Empty, _
                                                             0, 0, _
                                                             0)
            End If
        End If

        If Not String.IsNullOrEmpty(result) Then
            ' Add cannot collide within one call because TryGetValue above has just missed for
            ' this key.
            _standardTemplates.Add(documentType, result)
        End If
        Return result
    End Function

    Public Overloads Function CreateNewDocument(ByVal documentType As swDocumentTypes_e) As SolidDocument
        ' When no template is found, Nothing reaches the path overload, where File.Exists(Nothing)
        ' is False and a FileNotFoundException follows.
        Return CreateNewDocument(GetDocumentTemplate(documentType))
    End Function

    Public Overloads Function CreateNewDocument(ByVal documentType As swDocumentTypes_e, ByVal targetPath As String) As SolidDocument
        If String.IsNullOrEmpty(targetPath) Then _
            Throw New ArgumentNullException("targetPath")

        Dim result As SolidDocument = CreateNewDocument(documentType)
        ' The new document is saved to targetPath and returned still open.
        result.Save(targetPath)

        Return result
    End Function

    Public Overloads Function CreateNewDocument(ByVal templatePath As String) As SolidDocument
        ' A missing template is reported with a localized FileNotFoundException before SolidWorks
        ' is asked to create anything.
        If Not File.Exists(templatePath) Then
            Throw New FileNotFoundException( _
                String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksNewTemplateNotFound, templatePath))
        End If

        Return SolidDocument.Create(DirectCast(_swxApplication.NewDocument(templatePath, 0, 0, 0), ModelDoc2), _
                                    True)
    End Function

    Public Overloads Function CreateNewDocument(ByVal templatePath As String, ByVal targetPath As String) As SolidDocument
        If String.IsNullOrEmpty(targetPath) Then _
            Throw New ArgumentNullException("targetPath")

        Dim result As SolidDocument = CreateNewDocument(templatePath)
        ' Same save-and-return behaviour as the document-type overload, but from an explicit
        ' template path.
        result.Save(targetPath)

        Return result
    End Function

    ''' <summary>
    ''' Requires an active part; MirrorPart opens the mirrored part as a new document that becomes
    ''' active, and comparing ActiveDoc before and after is how success is detected.
    ''' </summary>
    Public Function CreateMirroredPart() As SolidPart
        Dim solid As SolidPart

        Dim model As ModelDoc2 = DirectCast(_swxApplication.ActiveDoc, ModelDoc2)
        If model IsNot Nothing Then
            Try
                ' GetType here is the ModelDoc2 member returning the document type as an integer,
                ' not Object.GetType.
                If (model.GetType() <> CInt(swDocumentTypes_e.swDocPART)) Then
                    Throw New SolidWorksException(My.Resources.InvalidDocumentType)
                End If

                Dim partDoc As PartDoc = DirectCast(model, PartDoc)
                partDoc.MirrorPart()

                Dim newModel As ModelDoc2 = DirectCast(_swxApplication.ActiveDoc, ModelDoc2)
                ' If mirroring failed, the original document is still the active one
                If newModel Is model Then
                    Throw New SolidWorksException(My.Resources.ExceptionMirrorPartFailed)
                End If
                If newModel Is Nothing Then
                    Throw New SolidWorksException(My.Resources.ExceptionMirrorPartNoActiveDoc)
                End If

                ' The new document reference is handed to SolidPart, while the original model
                ' reference is released in Finally on success and on every exception.
                solid = New SolidPart(DirectCast(newModel, PartDoc), True)
            Finally
                Marshal.ReleaseComObject(model)
            End Try
        Else
            ' No active document at all is reported separately from a wrong document type.
            Throw New SolidWorksException(My.Resources.SolidWorksNoActiveDoc)
        End If

        Return solid
    End Function

    Public Function CreateMirroredPart(ByVal originalPart As SolidPart, ByVal mirrorPlane As Feature) As SolidPart
        If mirrorPlane Is Nothing Then _
            Throw New ArgumentNullException("mirrorPlane")

        ' Activates the original part by its title so MirrorPart works on it; originalPart must
        ' not be Nothing.
        SetActiveDocument(originalPart.Model)
        ' Append False replaces any existing selection with the plane, mark -1, before mirroring.
        mirrorPlane.Select2(False, -1)
        Return CreateMirroredPart()
    End Function

    Public Sub CloseDocument(ByVal titleOrFileName As String)
        ' Closes by title or file name without checking whether such a document is open.
        _swxApplication.CloseDoc(titleOrFileName)
    End Sub

    Public Sub CloseDocument(ByVal model As ModelDoc2)
        If model Is Nothing Then _
            Throw New ArgumentNullException("model")

        _swxApplication.CloseDoc(model.GetTitle())
    End Sub

    Public Sub CloseDocument(ByVal document As SolidDocument)
        If document Is Nothing Then _
            Throw New ArgumentNullException("document")

        ' The title is read before the wrapper is disposed; the document must not be used after
        ' this call.
        _swxApplication.CloseDoc(document.Model.GetTitle())
        document.Dispose()
    End Sub

    ''' <summary>
    ''' Speichert das Dokument unter dem angegebenen Pfad und stellt danach
    ''' das aktuelle Arbeitsverzeichnis von SolidWorks wieder her.
    ''' </summary>
    ''' <param name="document">Das zu bearbeitende Dokument.</param>
    ''' <example><code>
    ''' Dim doc As SolidDocument = solid.GetDocument()
    ''' solid.SecureSaveAsDocument(doc, "C:\Temp\NewName.sldprt", False)
    ''' </code></example>
    Public Sub SecureSaveAsDocument(ByVal document As SolidDocument, ByVal targetPath As String, ByVal saveAsCopy As Boolean)
        If document Is Nothing Then _
            Throw New ArgumentNullException("document")
        If String.IsNullOrEmpty(targetPath) Then _
            Throw New ArgumentNullException("targetPath")

        ' Saving under a new path can move SolidWorks' working directory, so it is put back in
        ' Finally even when the save throws.
        Dim previousPath As String = _swxApplication.GetCurrentWorkingDirectory()
        Try
            document.Save(targetPath, saveAsCopy)
        Finally
            _swxApplication.SetCurrentWorkingDirectory(previousPath)
        End Try
    End Sub

    Public Function GetDependencies(ByVal forPath As String, ByVal topLevelOnly As Boolean) As StringCollection
        If Not File.Exists(forPath) Then
            Throw New System.IO.FileNotFoundException("File not found", forPath)
        End If

        Dim content As New StringCollection()

        ' Not topLevelOnly asks for the full tree; the result is a flat array of pairs.
        Dim depList As String() = DirectCast(_swxApplication.GetDocumentDependencies2(forPath, _
                                                                                      Not topLevelOnly, _
                                                                                      True, False), String())
        If depList IsNot Nothing Then
            ' Only the second element of each pair is kept: {a, pathA, b, pathB} yields pathA and
            ' pathB. A Nothing result gives an empty collection.
            For i As Integer = 0 To depList.Length - 1 Step 2
                content.Add(depList(i + 1))
            Next
        End If

        Return content
    End Function

    Public Function GetCulture() As CultureInfo
        Dim culture As String = _swxApplication.GetCurrentLanguage()
        ' Maps the SolidWorks language name to a fixed culture, for instance "english" to en-GB;
        ' unknown names fall back to the current UI culture.
        Select Case culture
            Case "english" : Return CultureInfo.GetCultureInfo("en-GB")
            Case "german" : Return CultureInfo.GetCultureInfo("de-DE")
            Case "chinese" : Return CultureInfo.GetCultureInfo("zh-TW")
            Case "chinese-simplified" : Return CultureInfo.GetCultureInfo("zh-CHS")
            Case "czech" : Return CultureInfo.GetCultureInfo("cs-CZ")
            Case "french" : Return CultureInfo.GetCultureInfo("fr-FR")
            Case "italian" : Return CultureInfo.GetCultureInfo("it-IT")
            Case "japanese" : Return CultureInfo.GetCultureInfo("ja-JP")
            Case "korean" : Return CultureInfo.GetCultureInfo("ko-KR")
            Case "polish" : Return CultureInfo.GetCultureInfo("pl-PL")
            Case "portugese-brazilian" : Return CultureInfo.GetCultureInfo("pt-BR")
            Case "spanish" : Return CultureInfo.GetCultureInfo("es-ES")
            Case Else : Return CultureInfo.CurrentUICulture
        End Select
    End Function

    Public Overloads Function MessageBox(ByVal text As String) As DialogResult
        Return MessageBox(text, MessageBoxButtons.OK, MessageBoxIcon.None)
    End Function

    Public Overloads Function MessageBox( _
        ByVal text As String, _
        ByVal buttons As MessageBoxButtons, _
        ByVal icon As MessageBoxIcon) As DialogResult

        ' Owned by this window, so the box is modal to the SolidWorks frame; the title always
        ' comes from resources.
        Return System.Windows.Forms.MessageBox.Show( _
            Me, text, My.Resources.MessageBoxTitle, buttons, icon, _
            MessageBoxDefaultButton.Button1, CType(0, MessageBoxOptions))
    End Function

    Public Sub SetChildForm(ByVal window As IWin32Window)
        ' Links this window and the given window through WindowUtils both as parent and as owner.
        WindowUtils.SetParent(Me, window)
        WindowUtils.SetOwner(Me, window)
    End Sub

    Public Sub ShowChildForm(ByVal window As Form)
        SetChildForm(window)
        ' Application.Run starts a message loop and blocks until the form closes.
        Application.Run(window)
    End Sub

    Public Sub Close()
        ' CloseImpl has already fully released the COM object, so the release inside Dispose can
        ' raise InvalidComObjectException, which Dispose catches.
        CloseImpl()
        Me.Dispose()
    End Sub

    Private Sub CloseImpl()
        ' The process is looked up before ExitApp and the final release, while the COM object can
        ' still report its ID.
        Dim swProc As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessById(_swxApplication.GetProcessID())
        Using swProc
            _swxApplication.ExitApp()
            Marshal.FinalReleaseComObject(_swxApplication)

            ' SolidWorks gets 10 seconds to exit on its own; after that it is killed and waited
            ' for without a timeout.
            If Not swProc.WaitForExit(10000) Then
                _log.DebugFormat("SolidWorks didn't close after 10 seconds. Forcing it to close.")
                swProc.Kill()
                swProc.WaitForExit()
            End If
        End Using
    End Sub

    Public Sub Restart()
        ' State must be captured before CloseImpl, since afterwards the old object is released.
        Dim state As ApplicationState = ApplicationState.Capture(_swxApplication)
        CloseImpl()

        ' The new server uses the same start version as the original one, 0 when the instance was
        ' attached.
        _swxApplication = CreateSwApp(_startVersion)
        ' The cached frame handle belongs to the closed process and is cleared so Handle reads the
        ' new frame.
        _handle = IntPtr.Zero
        state.Apply(_swxApplication)
    End Sub

    Public Function GetAddIn(ByVal type As Type) As Object
        If type Is Nothing Then _
            Throw New ArgumentNullException("type")

        ' Format "B" gives the GUID in its braces-enclosed form.
        Return _swxApplication.GetAddInObject(type.GUID.ToString("B"))
    End Function
#End Region

#Region "Shared Methods"
    Public Shared Function GetActiveApplication() As SolidApplication

        ' Attaches to a running SolidWorks with disposal allowed, so Dispose releases this
        ' reference without exiting SolidWorks; Nothing is returned when no object is found.
        Dim swApp As SldWorks = DirectCast(MarshalUtils.GetActiveObject(_solidWorksProgId), SldWorks)
        If swApp IsNot Nothing Then
            Return New SolidApplication(swApp, True)
        End If
        Return Nothing
    End Function

    <Obsolete("Verschoben. Verwenden Sie stattdessen SolidDocument.GetDocumentType().")> _
    Public Shared Function GetDocumentTypeByExtension(ByVal fileName As String) As swDocumentTypes_e
        ' Forwarder kept for compatibility.
        Return SolidDocument.GetDocumentType(fileName)
    End Function

    <Obsolete("Verschoben. Verwenden Sie stattdessen SolidDocument.GetExtension().")> _
    Public Shared Function GetExtensionByDocumentType( _
        ByVal documentType As swDocumentTypes_e) As String

        ' Forwarder kept for compatibility.
        Return SolidDocument.GetExtension(documentType)
    End Function
#End Region

#Region "Private Members"
    Private _swxApplication As SldWorks
    ''' <summary>
    ''' Every constructor overwrites this default.
    ''' </summary>
    Private _disposeSolidApp As Boolean = True
    ''' <summary>
    ''' Set only by the private constructor; zero means the unversioned progID in CreateSwApp.
    ''' </summary>
    Private ReadOnly _startVersion As Integer
    Private Const _solidWorksProgId As String = "SldWorks.Application"
#End Region


#Region "IWin32Window Members"
    ''' <summary>
    ''' Lazily filled by Handle, and reset by Restart and Dispose.
    ''' </summary>
    Private _handle As IntPtr = IntPtr.Zero

    Public ReadOnly Property Handle() As IntPtr Implements IWin32Window.Handle
        Get
            ' The frame's window handle is read once and cached; the Frame reference is released
            ' straight after.
            If _handle = IntPtr.Zero AndAlso _swxApplication IsNot Nothing Then
                Dim frame As Frame = DirectCast(_swxApplication.Frame(), Frame)
                _handle = CType(frame.GetHWnd(), IntPtr)
                Marshal.ReleaseComObject(frame)
            End If
            Return _handle
        End Get
    End Property
#End Region

#Region "IDisposable Members"
    Private _disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

    Public ReadOnly Property IsDiposed() As Boolean
        Get
            Return Me._disposedValue
        End Get
    End Property


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            ' An instance built with allowDispose False leaves the COM object to its owner.
            If _swxApplication IsNot Nothing AndAlso _disposeSolidApp Then
                Try
                    Marshal.ReleaseComObject(_swxApplication)
                    _swxApplication = Nothing
                Catch ex As InvalidComObjectException
                End Try
            End If
            _handle = IntPtr.Zero

            Me._disposedValue = True

            ' Disposed is raised only once, guarded by _disposedValue.
            OnDisposed(EventArgs.Empty)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Finalization is suppressed after the explicit dispose.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region "ISolidPreferenceHandler Memebers"

    Public Function GetPreference(ByVal preference As swUserPreferenceDoubleValue_e) As Double _
        Implements ISolidPreferenceHandler.GetPreference
        ' Each getter passes the enum as an integer to the matching SolidWorks preference call.
        Return _swxApplication.GetUserPreferenceDoubleValue(CInt(preference))
    End Function

    Public Function GetPreference(ByVal preference As swUserPreferenceIntegerValue_e) As Integer _
        Implements ISolidPreferenceHandler.GetPreference
        Return _swxApplication.GetUserPreferenceIntegerValue(CInt(preference))
    End Function

    Public Function GetPreference(ByVal preference As swUserPreferenceStringValue_e) As String _
        Implements ISolidPreferenceHandler.GetPreference
        Return _swxApplication.GetUserPreferenceStringValue(CInt(preference))
    End Function

    Public Function GetPreference(ByVal preference As swUserPreferenceToggle_e) As Boolean _
        Implements ISolidPreferenceHandler.GetPreference
        Return _swxApplication.GetUserPreferenceToggle(CInt(preference))
    End Function

    Public Function GetPreference(ByVal preference As swUserPreferenceStringListValue_e) As IEnumerable(Of String) _
        Implements ISolidPreferenceHandler.GetPreference
        ' The stored list is one string; it is split on LF or CRLF and empty entries are dropped.
        Return _swxApplication.GetUserPreferenceStringListValue(CInt(preference)).Split( _
            New String() {vbLf, vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function SetPreference(ByVal preference As swUserPreferenceDoubleValue_e, ByVal value As Double) As Boolean _
        Implements ISolidPreferenceHandler.SetPreference
        Return _swxApplication.SetUserPreferenceDoubleValue(CInt(preference), value)
    End Function

    Public Function SetPreference(ByVal preference As swUserPreferenceIntegerValue_e, ByVal value As Integer) As Boolean _
        Implements ISolidPreferenceHandler.SetPreference
        Return _swxApplication.SetUserPreferenceIntegerValue(CInt(preference), value)
    End Function

    Public Function SetPreference(ByVal preference As swUserPreferenceStringValue_e, ByVal value As String) As Boolean _
        Implements ISolidPreferenceHandler.SetPreference
        Return _swxApplication.SetUserPreferenceStringValue(CInt(preference), value)
    End Function

    Public Sub SetPreference(ByVal preference As swUserPreferenceToggle_e, ByVal value As Boolean) _
        Implements ISolidPreferenceHandler.SetPreference
        ' Unlike the other setters, the toggle setter returns no success flag.
        _swxApplication.SetUserPreferenceToggle(CInt(preference), value)
    End Sub

    Public Sub SetPreference( _
        ByVal preference As swUserPreferenceStringListValue_e, ByVal value As IEnumerable(Of String)) _
        Implements ISolidPreferenceHandler.SetPreference

        Dim content As StringBuilder = New StringBuilder()
        ' Items are joined with LF to match the getter: {"a","b"} becomes "a" LF "b", an empty
        ' sequence becomes an empty string, and Nothing is passed through as Nothing.
        If value IsNot Nothing Then
            For Each item As String In value
                If content.Length > 0 Then content.Append(ControlChars.Lf)
                content.Append(item)
            Next
            _swxApplication.SetUserPreferenceStringListValue(CInt(preference), content.ToString())
        Else
            _swxApplication.SetUserPreferenceStringListValue(CInt(preference), Nothing)
        End If
    End Sub
#End Region



#Region "Events"
    ''' <summary>
    ''' Raised once from Dispose(Boolean).
    ''' </summary>
    Public Event Disposed As EventHandler(Of EventArgs)

    Protected Overridable Sub OnDisposed(ByVal e As EventArgs)
        RaiseEvent Disposed(Me, e)
    End Sub

    ''' <summary>
    ''' Raised by OpenDocument before it throws; setting Handled suppresses the exception.
    ''' </summary>
    Public Event OpenFailed As EventHandler(Of OpenFailedEventArgs)

    Protected Overridable Sub OnOpenFailed(ByVal e As OpenFailedEventArgs)
        RaiseEvent OpenFailed(Me, e)
    End Sub
#End Region

End Class
