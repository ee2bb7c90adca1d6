Imports System.Globalization
Imports System.Runtime.InteropServices
Imports log4net
Imports swConst = SolidWorks.Interop.swconst
Imports sw = SolidWorks.Interop.sldworks

''' <summary>
''' Representation of a generic SolidWorks document (<see cref="SolidPart"/>, <see cref="SolidAssembly"/>, <see cref="SolidDrawing"/>).
''' </summary>
''' <seealso cref="SolidPart"/>
''' <seealso cref="SolidAssembly"/>
''' <seealso cref="SolidDrawing"/>
<DebuggerDisplay("{" & NameOf(SolidDocument.Title) & ",nq} ({" & NameOf(SolidDocument.Path) & "})")>
Public MustInherit Class SolidDocument
    Implements IDisposable, ISolidPreferenceHandler, IEquatable(Of SolidDocument)

    ''' <summary>
    ''' A model instance of a generic SolidWorks document. This property must be set.
    ''' </summary>
    ''' <value>The SolidWorks model.</value>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _model As sw.ModelDoc2

    ''' <summary>
    ''' Whether or not the SolidWorks model instance should be disposed when the
    ''' SolidDocument instance is disposed.
    ''' </summary>
    ''' <value><see langword="true"/> if the model can be disposed; otherwise, <see langword="false"/>.</value>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _disposeModel As Boolean = True

    ''' <summary>
    ''' Whether or not this SolidDocument has been disposed.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _disposedValue As Boolean

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="SolidDocument"/> class with the given 
    ''' SolidWorks model and sets whether or not the SolidWorks model may be automatically disposed.
    ''' </summary>
    ''' <param name="model">The SolidWorks model.</param>
    ''' <param name="allowDispose">Whether or not the model may be disposed when the SolidDocument instance is disposed.</param>
    ''' <exception cref="ArgumentNullException"><paramref name="model"/> is <see langword="null"/>.</exception>
    Protected Sub New(model As sw.ModelDoc2, allowDispose As Boolean)
        If model Is Nothing Then
            Throw New ArgumentNullException(NameOf(model))
        End If
        ' Unless allowDispose is True, the caller keeps ownership of the model and must keep
        ' it alive while this instance is used. With True, Dispose releases it.
        _model = model
        _disposeModel = allowDispose
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the type of the SolidWorks document.
    ''' </summary>
    ''' <value>The type of the SolidWorks document.</value>
    Public MustOverride ReadOnly Property ModelType As swConst.swDocumentTypes_e

    ''' <summary>
    ''' Gets the feature with the specified name.
    ''' </summary>
    ''' <param name="name">The name of the feature.</param>
    ''' <returns>The feature with the specified name.</returns>
    Public MustOverride Function GetFeatureByName(name As String) As sw.IFeature

    ''' <summary>
    ''' Gets the SolidWorks model.
    ''' </summary>
    ''' <value>The SolidWorks model.</value>
    Public ReadOnly Property Model() As sw.ModelDoc2
        Get
            ' Returns the held reference itself, so releasing it from outside also breaks this
            ' instance.
            Return _model
        End Get
    End Property

    ''' <summary>
    ''' Gets the full path of the SolidWorks document.
    ''' </summary>
    ''' <value>The full path of the SolidWorks document.</value>
    Public ReadOnly Property Path As String
        Get
            Return _model.GetPathName()
        End Get
    End Property

    ''' <summary>
    ''' Gets the file name of the SolidWorks document.
    ''' </summary>
    ''' <value>The file name of the SolidWorks document.</value>
    Public ReadOnly Property Title As String
        Get
            Return _model.GetTitle()
        End Get
    End Property

    ''' <summary>
    ''' Determines whether this instance is opened as read-only.
    ''' </summary>
    ''' <returns><see langword="true"/> if this instance is opened as read-only; otherwise, <see langword="false"/>.</returns>
    Public ReadOnly Property [ReadOnly]() As [Boolean]
        Get
            Return _model.IsOpenedReadOnly()
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Saves this SolidDocument.
    ''' </summary>
    ''' <exception cref="SolidWorksSaveException">An error occurred while saving.</exception>
    Public Sub Save()
        Dim errors As Integer, warnings As Integer
        Try
            ' Silent makes the save run without any user interaction.
            If Not _model.Save3(swConst.swSaveAsOptions_e.swSaveAsOptions_Silent, errors, warnings) Then
                ' A False return from Save3 is not a COMException, so this SolidWorksException
                ' is not caught below and reaches the caller unwrapped. Error and warning
                ' codes that match a defined member are shown by name. Any other value is
                ' shown as its invariant-culture number.
                Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksSaveDocumentFailed, _model.GetPathName(), If([Enum].IsDefined(GetType(swConst.swFileSaveError_e), errors), CType(errors, swConst.swFileSaveError_e).ToString(), errors.ToString(CultureInfo.InvariantCulture)), If([Enum].IsDefined(GetType(swConst.swFileSaveWarning_e), warnings), CType(warnings, swConst.swFileSaveWarning_e).ToString(), warnings.ToString(CultureInfo.InvariantCulture))))
            End If
        Catch ex As COMException
            ' Only COM failures are wrapped in SolidWorksSaveException. errors and warnings
            ' hold whatever Save3 set before failing, or 0 if it failed before setting them.
            ' They are cast without the defined-member check.
            Throw New SolidWorksSaveException(_model.GetPathName(), CType(errors, swConst.swFileSaveError_e), CType(warnings, swConst.swFileSaveWarning_e), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves this SolidDocument with the specified file name and location.
    ''' </summary>
    ''' <param name="savePath">The file name and optional path to save this SolidDocument as.</param>
    ''' <exception cref="SolidWorksSaveException">An error occurred while saving.</exception>
    Public Sub Save([savePath] As [String])
        Save(savePath, False)
    End Sub

    ''' <summary>
    ''' Saves this SolidDocument with the specified file name and location. The original file may be preserved
    ''' when the <paramref name="saveAsCopy"/> parameter is set to <see langword="true"/>.
    ''' </summary>
    ''' <param name="savePath">The file name and optional path to save this SolidDocument as.</param>
    ''' <param name="saveAsCopy">If set to <see langword="true"/>, saves this SolidDocument as a copy.</param>
    ''' <exception cref="SolidWorksSaveException">An error occurred while saving.</exception>
    Public Sub Save(savePath As [String], saveAsCopy As [Boolean])
        ' The Extension reference is taken before Try, so Finally always has an assigned
        ' reference to release, including when SaveAs throws.
        Dim modelExtension As sw.ModelDocExtension = _model.Extension
        Dim errors As Integer, warnings As Integer
        Try
            Dim saveOptions As swConst.swSaveAsOptions_e = swConst.swSaveAsOptions_e.swSaveAsOptions_Silent
            If saveAsCopy Then
                ' Copy writes the file to savePath while this document stays bound to its
                ' current path. Without it, the document becomes the file at savePath.
                saveOptions = saveOptions Or swConst.swSaveAsOptions_e.swSaveAsOptions_Copy
            End If
            If Not modelExtension.SaveAs(savePath, CInt(swConst.swSaveAsVersion_e.swSaveAsCurrentVersion), CInt(saveOptions), Nothing, errors, warnings) Then
                ' As in Save(), a False return throws SolidWorksException naming savePath and
                ' is not wrapped by the handler below.
                Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksSaveDocumentFailed, savePath, If([Enum].IsDefined(GetType(swConst.swFileSaveError_e), errors), CType(errors, swConst.swFileSaveError_e).ToString(), errors.ToString(CultureInfo.InvariantCulture)), If([Enum].IsDefined(GetType(swConst.swFileSaveWarning_e), warnings), CType(warnings, swConst.swFileSaveWarning_e).ToString(), warnings.ToString(CultureInfo.InvariantCulture))))
            End If
        Catch ex As COMException
            ' The exception receives both the document's current path and the requested
            ' savePath.
            Throw New SolidWorksSaveException(_model.GetPathName(), savePath, CType(errors, swConst.swFileSaveError_e), CType(warnings, swConst.swFileSaveWarning_e), ex)
        Finally
            Marshal.ReleaseComObject(modelExtension)
        End Try
    End Sub

    ''' <summary>
    ''' Enables or disables the graphics update in the model view, feature manager and configuration manager.
    ''' This method may be used to enhance performance.
    ''' </summary>
    ''' <param name="enabled">Enable or disable graphics update.</param>
    ''' <remarks>A call to the <see cref="Redraw()"/> method is required to force a layout refresh when disabling occurred.</remarks>
    ''' <seealso cref="ToggleSketchUpdate(Boolean)"/>
    Public Overridable Sub ToggleGraphicsUpdate(enabled As Boolean)
        ' ActiveView is Nothing for a document without an open view. The view step is then
        ' skipped and only the trees are toggled, whereas Redraw throws in that case. Each
        ' reference is released right after use so none outlives the call.
        Dim view As sw.ModelView = DirectCast(_model.ActiveView, sw.ModelView)
        If view IsNot Nothing Then
            view.EnableGraphicsUpdate = enabled
            Marshal.ReleaseComObject(view)
        End If
        Dim featureManager As sw.FeatureManager = _model.FeatureManager
        If featureManager IsNot Nothing Then
            ' Both the tree contents and the tree window are toggled, so neither updates while
            ' graphics update is off.
            featureManager.EnableFeatureTree = enabled
            featureManager.EnableFeatureTreeWindow = enabled
            Marshal.ReleaseComObject(featureManager)
        End If
        Dim configurationManager As sw.ConfigurationManager = _model.ConfigurationManager
        If configurationManager IsNot Nothing Then
            configurationManager.EnableConfigurationTree = enabled
            Marshal.ReleaseComObject(configurationManager)
        End If
    End Sub

    ''' <summary>
    ''' Enables or disables the update of sketches entities in this document.
    ''' </summary>
    ''' <param name="enabled">Enable or disable sketches update.</param>
    ''' <seealso cref="ToggleGraphicsUpdate(Boolean)"/>
    Public Overridable Sub ToggleSketchUpdate(enabled As Boolean)
        Dim sketchManager As sw.SketchManager = _model.SketchManager
        If sketchManager IsNot Nothing Then
            ' AddToDB is the inverse of enabled. Disabling sketch update adds new entities
            ' straight to the sketch database, skipping inference and snapping, and
            ' DisplayWhenAdded False keeps them from being drawn one by one. Calling with True
            ' switches both back to interactive behaviour.
            sketchManager.AddToDB = Not enabled
            sketchManager.DisplayWhenAdded = enabled
            Marshal.ReleaseComObject(sketchManager)
        End If
    End Sub

    ''' <summary>
    ''' Determines whether graphics update is enabled or not.
    ''' </summary>
    ''' <returns><see langword="true"/> if graphics update is enabled; otherwise, <see langword="false"/>.</returns>
    Public Function IsGraphicsUpdateEnabled() As [Boolean]
        ' Without an active view this returns False, so False does not distinguish disabled
        ' updates from a missing view.
        Dim view As sw.ModelView = DirectCast(_model.ActiveView, sw.ModelView)
        If view IsNot Nothing Then
            Dim enabled As [Boolean] = view.EnableGraphicsUpdate
            Marshal.ReleaseComObject(view)
            Return enabled
        End If
        Return False
    End Function

    ''' <summary>
    ''' Locks or unlocks the active SolidWorks window and prevents or allows the user access to it.
    ''' </summary>
    ''' <param name="locked"><see langword="true"/> to lock the active SolidWorks window; otherwise, <see langword="false"/>.</param>
    ''' <remarks>
    ''' When a window is locked, no other window may be activated. SolidWorks resumes normal operation when unlocked.
    ''' </remarks>
    Public Sub ToggleLock(locked As [Boolean])
        If locked Then
            ' Lock and UnLock are passed straight through with no count kept. Every
            ' ToggleLock(True) therefore needs a matching ToggleLock(False) to give the user
            ' the window back.
            _model.Lock()
        Else
            _model.UnLock()
        End If
    End Sub

    ''' <summary>
    ''' Gets the last SolidWorks version to save this SolidDocument.
    ''' </summary>
    ''' <returns>The last SolidWorks version to save this SolidDocument.</returns>
    Public Function GetSolidWorksVersion() As SolidWorksVersion
        Dim versions() As String = CType(_model.VersionHistory(), String())
        If versions IsNot Nothing AndAlso versions.Length > 0 Then
            Dim version As String = versions(versions.Length - 1)
            ' The last VersionHistory entry is read as the latest save. Only the text before
            ' the first "[" is parsed, and it must equal a SolidWorksVersion member name
            ' exactly, because Enum.Parse here is case-sensitive. An entry without "[" makes
            ' Substring throw ArgumentOutOfRangeException, and an unknown name makes
            ' Enum.Parse throw ArgumentException.
            Return DirectCast([Enum].Parse(GetType(SolidWorksVersion), version.Substring(0, version.IndexOf("[", StringComparison.OrdinalIgnoreCase))), SolidWorksVersion)
        End If
        ' Unknown covers only an empty or missing history, not an entry that fails to parse.
        Return SolidWorksVersion.Unknown
    End Function

    ''' <summary>
    ''' Determines all dependencies of the SolidDocument.
    ''' </summary>
    ''' <param name="topLevelOnly"><see langword="true"/> to determine only the top level dependencies of the SolidDocument or <see langword="false"/> to include further levels in the result.</param>
    ''' <returns>The collection of dependencies.</returns>
    Public Function GetDependencies(topLevelOnly As Boolean) As Specialized.StringCollection
        ' The traverse flag is Not topLevelOnly. Passing True collects only direct references,
        ' and passing False walks the whole reference tree.
        Dim dependencies() As String = DirectCast(Model.GetDependencies2(Not topLevelOnly, True, False), String())
        Dim dependencyFiles As New Specialized.StringCollection
        ' A Nothing result gives an empty collection, never Nothing. Paths are added exactly
        ' as returned, and StringCollection does not remove repeats.
        If dependencies IsNot Nothing Then
            ' GetDependencies2 returns a flat array of pairs, with the file name at each even
            ' index and its full path at the following odd index. The loop therefore steps by
            ' 2 and keeps only the path: an array of 4 entries yields the paths at indexes 1
            ' and 3. The loop relies on the array having an even length.
            For i As Integer = 0 To dependencies.Length - 1 Step 2
                dependencyFiles.Add(dependencies(i + 1))
            Next
        End If
        Return dependencyFiles
    End Function

    ''' <overloads>Redraws the active view of the SolidDocument.</overloads>
    ''' <summary>
    ''' Redraws the active view of this SolidDocument.
    ''' </summary>
    ''' <exception cref="SolidWorksException">The active view is <see langword="null"/>.</exception>
    Public Sub Redraw()
        Redraw(False)
    End Sub

    ''' <summary>
    ''' Redraws the active view of this SolidDocument. Optionally, <paramref name="force"/> may be set
    ''' to <see langword="true"/> to force the refresh even when the graphics update has been disabled.
    ''' </summary>
    ''' <param name="force">If set to <see langword="true"/>, even redraws when graphics update is disabled.</param>
    ''' <exception cref="SolidWorksException">The active view is <see langword="null"/>.</exception>
    Public Sub Redraw(force As Boolean)
        Dim view As sw.ModelView = DirectCast(_model.ActiveView, sw.ModelView)
        If view IsNot Nothing Then
            ' Graphics update is switched on only for this redraw and switched off again, so
            ' the view ends in the disabled state it started in. WindowRedraw runs before
            ' updates are switched off so the window repaints too. Without force, a disabled
            ' view gets only GraphicsRedraw.
            If force AndAlso Not view.EnableGraphicsUpdate Then
                view.EnableGraphicsUpdate = True
                view.GraphicsRedraw(Nothing)
                _model.WindowRedraw()
                view.EnableGraphicsUpdate = False
            Else
                view.GraphicsRedraw(Nothing)
            End If
            Marshal.ReleaseComObject(view)
        Else
            Throw New SolidWorksException("Document has no active ModelView.")
        End If
    End Sub

    ''' <summary>
    ''' Redraws a specific area of the active view of this document.
    ''' </summary>
    ''' <param name="fromX">The x-coordinate of the top left corner.</param>
    ''' <param name="fromY">The y-coordinate of the top left corner.</param>
    ''' <param name="toX">The x-coordinate of the bottom right corner.</param>
    ''' <param name="toY">The y-coordinate of the bottom right corner.</param>
    Public Sub Redraw(fromX As Integer, fromY As Integer, toX As Integer, toY As Integer)
        Dim view As sw.ModelView = DirectCast(_model.ActiveView, sw.ModelView)
        If view IsNot Nothing Then
            ' The four integers are widened to Doubles in the order fromX, fromY, toX, toY,
            ' the rectangle layout GraphicsRedraw expects. Passing Nothing, as the other
            ' overloads do, redraws the whole view.
            Dim rect() As Double = {fromX, fromY, toX, toY}
            view.GraphicsRedraw(rect)
            Marshal.ReleaseComObject(view)
        Else
            Throw New SolidWorksException("Document has no active ModelView.")
        End If
    End Sub

    ''' <summary>
    ''' Forces a reload of the SolidDocument.
    ''' </summary>
    ''' <returns>A value that represents the status of the reload.</returns>
    Public Function Reload() As swConst.swComponentReloadError_e
        ' Reopens from the same path with the current read-only state. Unsaved changes are
        ' discarded because the third argument is True.
        Return CType(_model.ReloadOrReplace(_model.IsOpenedReadOnly(), _model.GetPathName(), True), swConst.swComponentReloadError_e)
    End Function

    ''' <summary>
    ''' Forces a reload of the SolidDocument, allows for it to be opened as read-only 
    ''' and specifies whether or not changes in the active document should be discarded.
    ''' </summary>
    ''' <param name="asReadOnly"><see langword="true"/> to force open as read-only; otherwise, <see langword="false"/>.</param>
    ''' <param name="discardChanges"><see langword="true"/> to discard the changes in the active document and reload the document from file; otherwise, <see langword="false"/>.</param>
    ''' <returns>A value that represents the status of the reload.</returns>
    Public Function Reload(asReadOnly As Boolean, discardChanges As Boolean) As swConst.swComponentReloadError_e
        ' The path passed is always the current one, so this reloads the document and never
        ' replaces it with another file.
        Return CType(_model.ReloadOrReplace(asReadOnly, _model.GetPathName(), discardChanges), swConst.swComponentReloadError_e)
    End Function
#End Region

#Region "3rd Party Storage"
    ''' <overloads>Gets the <see cref="System.IO.Stream"/> to the specified 3rd party storage.</overloads>
    ''' <summary>
    ''' Gets the <see cref="System.IO.Stream"/> to the 3rd party storage with the name
    ''' of the calling assembly.
    ''' </summary>
    ''' <param name="forWriting">Whether the storage should be returned for writing or reading. Set to <see langword="true"/> to get write access to the storage; <see langword="false"/> to get read access to the storage.</param>
    ''' <returns>The <see cref="System.IO.Stream"/> to the 3rd party storage.</returns>
    Public Function Get3rdPartyStorage(ByVal forWriting As Boolean) As System.IO.Stream
        ' The storage name is the simple name of the assembly calling this method, so each
        ' add-in assembly reads and writes its own storage. Code in another assembly must pass
        ' the name explicitly to share it.
        Return Get3rdPartyStorage(Reflection.Assembly.GetCallingAssembly().GetName().Name, forWriting)
    End Function

    ''' <summary>
    ''' Gets the <see cref="System.IO.Stream"/> to the 3rd party storage with the given
    ''' <paramref name="storageName"/> in this SolidDocument.
    ''' </summary>
    ''' <param name="storageName">The name of the 3rd party storage.</param>
    ''' <param name="forWriting">Whether the storage should be returned for writing or reading. Set to <see langword="true"/> for get write access to the storage; <see langword="false"/> to get read access to the storage.</param>
    ''' <returns>The <see cref="System.IO.Stream"/> to the 3rd party storage.</returns>
    Public Function Get3rdPartyStorage(ByVal storageName As String, ByVal forWriting As Boolean) As System.IO.Stream
        Return Util.ThirdPartyStorageStream.Create(_model, storageName, forWriting)
    End Function

#End Region

#Region "7.0 Blocking States"

    ''' <summary>
    ''' Returns what a <see cref="SolidDocument"/> may do at the current Blocking State.
    ''' </summary>
    ''' <returns>What a <see cref="SolidDocument"/> may do at the current Blocking State.</returns>
    Public Function GetBlockedRequirements() As ModifyRequirements
        ' The integer from GetBlockingState selects a fixed set of ModifyRequirements flags
        ' combined with Or, so callers test a single action with And. States outside 0 to 7
        ' fall to Case Else and return None, the same result as state 0. Case 6 sits before 4
        ' and 5, but Select Case matches by value, so the order has no effect.
        Select Case _model.GetBlockingState()
            Case 0
                Return ModifyRequirements.None
            Case 1
                Return ModifyRequirements.[Exit] Or ModifyRequirements.Close Or ModifyRequirements.Save Or ModifyRequirements.Print Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.ModifyView Or ModifyRequirements.Delete Or _
                ModifyRequirements.ActivateConfig Or ModifyRequirements.ActivateDocument
            Case 2
                Return ModifyRequirements.[Exit] Or ModifyRequirements.Open Or ModifyRequirements.Close Or ModifyRequirements.Save Or ModifyRequirements.Print Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.Delete Or _
                ModifyRequirements.ActivateConfig Or ModifyRequirements.ActivateDocument
            Case 3
                Return ModifyRequirements.[Exit] Or ModifyRequirements.Open Or ModifyRequirements.Close Or ModifyRequirements.Save Or ModifyRequirements.Print Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.Delete Or _
                ModifyRequirements.ActivateConfig
            Case 6
                Return ModifyRequirements.[Exit] Or ModifyRequirements.Open Or ModifyRequirements.Close Or ModifyRequirements.Save Or ModifyRequirements.Print Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.ModifyView Or _
                ModifyRequirements.ModifyComponentView Or ModifyRequirements.Delete Or ModifyRequirements.ActivateConfig Or ModifyRequirements.ActivateDocument
            Case 4
                Return ModifyRequirements.[Exit] Or ModifyRequirements.Open Or ModifyRequirements.Close Or ModifyRequirements.Save Or ModifyRequirements.Print Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.ActivateConfig
            Case 5
                Return ModifyRequirements.ModifyBlock
            Case 7
                Return ModifyRequirements.Save Or ModifyRequirements.Modify Or ModifyRequirements.ModifyBlock Or ModifyRequirements.Delete Or ModifyRequirements.ActivateConfig
            Case Else
                Return ModifyRequirements.None
        End Select
    End Function
#End Region

#Region "Static Methods"

    ''' <summary>
    ''' Creates a new SolidDocument instance depending on the type of <paramref name="model"/>.
    ''' </summary>
    ''' <param name="model">The SolidWorks model.</param>
    ''' <param name="allowDispose">Whether or not the model may be disposed when the SolidDocument instance is disposed.</param>
    ''' <returns>The SolidWorks model as generic SolidDocument.</returns>
    ''' <exception cref="ArgumentNullException"><paramref name="model"/> is <see langword="null"/>.</exception>
    ''' <exception cref="ArgumentException"><paramref name="model"/> has an unknown type.</exception>
    Public Shared Function Create(model As sw.ModelDoc2, allowDispose As Boolean) As SolidDocument
        If model Is Nothing Then
            Throw New ArgumentNullException(NameOf(model))
        End If

        ' The first matching interface decides the wrapper type. A ModelDoc2 that is none of
        ' the three document kinds is rejected rather than wrapped.
        If TypeOf model Is sw.PartDoc Then
            Return New SolidPart(DirectCast(model, sw.PartDoc), allowDispose)
        ElseIf TypeOf model Is sw.AssemblyDoc Then
            Return New SolidAssembly(DirectCast(model, sw.AssemblyDoc), allowDispose)
        ElseIf TypeOf model Is sw.DrawingDoc Then
            Return New SolidDrawing(DirectCast(model, sw.DrawingDoc), allowDispose)
        Else
            Throw New ArgumentException(My.Resources.UnknownDocumentType, NameOf(model))
        End If
    End Function

    ''' <summary>
    ''' Gets the SolidWorks document type for the specified file name.
    ''' </summary>
    ''' <param name="fileName">The file name.</param>
    ''' <returns>The corresponding SolidWorks document type.</returns>
    ''' <exception cref="ArgumentNullException"><paramref name="fileName"/> is <see langword="null"/> (<see langword="Nothing"/> in Visual Basic) or <see cref="String.Empty"/>.</exception>
    Public Shared Function GetDocumentType(fileName As [String]) As swConst.swDocumentTypes_e
        ' An empty string is also rejected with ArgumentNullException, not ArgumentException.
        If [String].IsNullOrEmpty(fileName) Then
            Throw New ArgumentNullException(NameOf(fileName))
        End If

        ' Extensions are compared upper-cased, so matching ignores case. "Bracket.SldPrt"
        ' gives ".SLDPRT" and maps to swDocPART. "Bracket.sldprt.bak" gives ".BAK" and maps to
        ' swDocNONE, as does a name with no extension. Path.GetExtension throws
        ' ArgumentException for characters that are invalid in a path.
        Select Case System.IO.Path.GetExtension(fileName).ToUpperInvariant()
            ' The label is written in lower case and upper-cased so it matches the upper-cased
            ' extension.
            Case ".sldprt".ToUpperInvariant(), ".PRT"
                Return swConst.swDocumentTypes_e.swDocPART
            Case ".sldasm".ToUpperInvariant(), ".ASM"
                Return swConst.swDocumentTypes_e.swDocASSEMBLY
            Case ".slddrw".ToUpperInvariant(), ".DRW"
                Return swConst.swDocumentTypes_e.swDocDRAWING
            Case Else
                Return swConst.swDocumentTypes_e.swDocNONE
        End Select
    End Function

    ''' <summary>
    ''' Gets the standard file extension for the specified SolidWorks <paramref name="documentType"/>.
    ''' </summary>
    ''' <param name="documentType">The SolidWorks document type.</param>
    ''' <returns>The standard file extension of the specified SolidWorks <paramref name="documentType"/>.</returns>
    ''' <exception cref="ArgumentException"><paramref name="documentType"/> is not supported.</exception>
    Public Shared Function GetExtension(documentType As swConst.swDocumentTypes_e) As String
        ' Always returns the native lower-case extension with its dot. It is therefore not the
        ' inverse of GetDocumentType for the short names: ".PRT" maps to swDocPART, which maps
        ' back to ".sldprt". Every other type, including swDocNONE, throws.
        Select Case documentType
            Case swConst.swDocumentTypes_e.swDocPART
                Return ".sldprt"
            Case swConst.swDocumentTypes_e.swDocASSEMBLY
                Return ".sldasm"
            Case swConst.swDocumentTypes_e.swDocDRAWING
                Return ".slddrw"
            Case Else
                Throw New ArgumentException(String.Format(CultureInfo.CurrentUICulture, My.Resources.SolidWorksUnknownExtension, documentType), NameOf(documentType))
        End Select
    End Function
#End Region

#Region "Object Overrides"

    ''' <summary>
    ''' Returns a <see cref="System.String"/> that represents this instance.
    ''' </summary>
    ''' <returns>A <see cref="System.String"/> that represents this instance.</returns>
    Public Overrides Function ToString() As String
        Return _model.GetTitle()
    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Gets whether or not this SolidDocument has been disposed.
    ''' </summary>
    ''' <value><see langword="true"/> if this SolidDocument has been disposed; otherwise, <see langword="false"/>.</value>
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Releases the unmanaged resources used by the SolidDocument and optionally releases the managed resources.
    ''' </summary>
    ''' <param name="disposing"><see langword="true"/> to release both managed and unmanaged resources; <see langword="false"/> to release only unmanaged resources.</param>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            ' With allowDispose False, the model stays with whoever supplied it and is not
            ' released here. ReleaseComObject acts on the shared runtime wrapper, so any
            ' reference obtained earlier from Model is unusable afterwards. Because _model
            ' becomes Nothing, members that read it must not be called after disposal. The
            ' _disposedValue check keeps a second Dispose from releasing twice or raising
            ' Disposed again.
            If _disposeModel AndAlso _model IsNot Nothing Then
                Marshal.ReleaseComObject(_model)
                _model = Nothing
            End If
            _disposedValue = True
            ' This runs after _disposedValue is set and the model is released. Disposed
            ' handlers therefore see IsDisposed as True and must not use Model when this
            ' instance owned it.
            OnDisposed(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Releases all resources used by this SolidDocument.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "ISolidPreferenceHandler Support"
    ''' <summary>
    ''' Returns the value of a double-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be returned.</param>
    ''' <returns>The value of the specified double-valued user preference.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceDoubleValue_e.html">
    ''' swUserPreferenceDoubleValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function GetPreference(preference As swConst.swUserPreferenceDoubleValue_e) As Double Implements ISolidPreferenceHandler.GetPreference
        Return _model.GetUserPreferenceDoubleValue(preference)
    End Function

    ''' <summary>
    ''' Returns the value of an integer-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be returned.</param>
    ''' <returns>The value of the specified integer-valued user preference.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceIntegerValue_e.html">
    ''' swUserPreferenceIntegerValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function GetPreference(preference As swConst.swUserPreferenceIntegerValue_e) As Integer Implements ISolidPreferenceHandler.GetPreference
        Return _model.GetUserPreferenceIntegerValue(preference)
    End Function

    ''' <summary>
    ''' Returns the value of a text-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be returned.</param>
    ''' <returns>The value of the specified string-valued user preference.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceStringValue_e.html">
    ''' swUserPreferenceStringValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function GetPreference(preference As swConst.swUserPreferenceStringValue_e) As String Implements ISolidPreferenceHandler.GetPreference
        Return _model.GetUserPreferenceStringValue(preference)
    End Function

    ''' <summary>
    ''' Returns the value of a toggle user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be returned.</param>
    ''' <returns>The value of the specified toggle user preference.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceToggle_e.html">
    ''' swUserPreferenceToggle_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function GetPreference(preference As swConst.swUserPreferenceToggle_e) As [Boolean] Implements ISolidPreferenceHandler.GetPreference
        Return _model.GetUserPreferenceToggle(preference)
    End Function

    ''' <summary>
    ''' Returns the value of a string-list user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be returned.</param>
    ''' <returns>The value of the specified string-list user preference.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceStringListValue_e.html">
    ''' swUserPreferenceStringListValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    ''' <exception cref="System.NotSupportedException">Model documents do not support string-lists as user preferences.</exception>
    Public Function GetPreference(preference As swConst.swUserPreferenceStringListValue_e) As System.Collections.Generic.IEnumerable(Of String) Implements ISolidPreferenceHandler.GetPreference
        ' Always throws. Callers going through ISolidPreferenceHandler must not route
        ' string-list preferences to a document.
        Throw New System.NotSupportedException(My.Resources.ModelDocStringListPreferenceNotSupported)
    End Function

    ''' <summary>
    ''' Sets the value of a double-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be set.</param>
    ''' <param name="value">The value to which to set the specified user preference.</param>
    ''' <returns><see langword="true"/> if the double-valued user preference was set; otherwise, <see langword="false"/>.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceDoubleValue_e.html">
    ''' swUserPreferenceDoubleValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function SetPreference(preference As swConst.swUserPreferenceDoubleValue_e, value As Double) As Boolean Implements ISolidPreferenceHandler.SetPreference
        Return _model.SetUserPreferenceDoubleValue(preference, value)
    End Function

    ''' <summary>
    ''' Sets the value of an integer-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be set.</param>
    ''' <param name="value">The value to which to set the specified user preference.</param>
    ''' <returns><see langword="true"/> if the integer-valued user preference was set; otherwise, <see langword="false"/>.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceIntegerValue_e.html">
    ''' swUserPreferenceIntegerValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function SetPreference(preference As swConst.swUserPreferenceIntegerValue_e, value As Integer) As Boolean Implements ISolidPreferenceHandler.SetPreference
        Return _model.SetUserPreferenceIntegerValue(preference, value)
    End Function

    ''' <summary>
    ''' Sets the value of a text-valued user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be set.</param>
    ''' <param name="value">The value to which to set the specified user preference.</param>
    ''' <returns><see langword="true"/> if the text-valued user preference was set; otherwise, <see langword="false"/>.</returns>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceStringValue_e.html">
    ''' swUserPreferenceStringValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Function SetPreference(preference As swConst.swUserPreferenceStringValue_e, value As [String]) As Boolean Implements ISolidPreferenceHandler.SetPreference
        Return _model.SetUserPreferenceStringValue(preference, value)
    End Function

    ''' <summary>
    ''' Sets the value of a toggle user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be set.</param>
    ''' <param name="value">The value to which to set the specified user preference.</param>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceToggle_e.html">
    ''' swUserPreferenceToggle_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    Public Sub SetPreference(preference As swConst.swUserPreferenceToggle_e, value As [Boolean]) Implements ISolidPreferenceHandler.SetPreference
        _model.SetUserPreferenceToggle(preference, value)
    End Sub

    ''' <summary>
    ''' Sets the value of a string-list user preference of this SolidDocument.
    ''' </summary>
    ''' <param name="preference">The user preference to be set.</param>
    ''' <param name="value">The value to which to set the specified user preference.</param>
    ''' <remarks>
    ''' For the corresponding value for each preference, see the
    ''' <see href="http://help.solidworks.com/2015/english/api/sldworksapi/SOLIDWORKS.Interop.swconst~SOLIDWORKS.Interop.swconst.swUserPreferenceStringListValue_e.html">
    ''' swUserPreferenceStringListValue_e Enumeration
    ''' </see> 
    ''' topic in the API Help.
    ''' </remarks>
    ''' <exception cref="System.NotSupportedException">Model documents do not support string-lists as user preferences.</exception>
    Public Sub SetPreference(preference As swConst.swUserPreferenceStringListValue_e, value As System.Collections.Generic.IEnumerable(Of String)) Implements ISolidPreferenceHandler.SetPreference
        ' Always throws, for the same reason as the string-list GetPreference.
        Throw New System.NotSupportedException(My.Resources.ModelDocStringListPreferenceNotSupported)
    End Sub
#End Region

#Region "IEquatable Support"
    ''' <summary>
    ''' Determines whether the specified <see cref="SolidDocument"/> is equal to this instance.
    ''' </summary>
    ''' <param name="other">The <see cref="SolidDocument"/> to compare with this instance.</param>
    ''' <returns><see langword="true"/> if the specified <see cref="SolidDocument"/> is equal to this instance; otherwise, <see langword="false"/>.</returns>
    ''' <remarks>Two <see cref="SolidDocument"/>s are equal when they represent the same SolidWorks COM document.</remarks>
    Public Overloads Function Equals(other As SolidDocument) As Boolean Implements IEquatable(Of SolidDocument).Equals
        If other IsNot Nothing Then
            ' Equality is reference identity of the wrapped COM object. Two SolidDocument
            ' instances over the same model are equal whatever their allowDispose setting.
            Return _model Is other.Model
        End If
        Return False
    End Function
#End Region

#Region "Events"

    ''' <summary>
    ''' Occurs just before a model document is saved.
    ''' </summary>
    Public Event FileSaving As EventHandler(Of Managed.Events.DocumentSavingEventArgs)

    ''' <summary>
    ''' Raises the <see cref="FileSaving"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="Managed.Events.DocumentSavingEventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnFileSaving(e As Managed.Events.DocumentSavingEventArgs)
        RaiseEvent FileSaving(Me, e)
    End Sub

    ''' <summary>
    ''' Occurs just after a model document is saved.
    ''' </summary>
    Public Event FileSaved As EventHandler(Of Managed.Events.DocumentSavedEventArgs)

    ''' <summary>
    ''' Raises the <see cref="FileSaved"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="Managed.Events.DocumentSavedEventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnFileSaved(e As Managed.Events.DocumentSavedEventArgs)
        RaiseEvent FileSaved(Me, e)
    End Sub


    ''' <summary>
    ''' Occurs when saving a model document has been canceled.
    ''' </summary>
    Public Event FileSaveCanceled As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="FileSaveCanceled"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnFileSaveCanceled(e As EventArgs)
        RaiseEvent FileSaveCanceled(Me, e)
    End Sub

    ''' <summary>
    ''' Occurs before a document is saved to external storage.
    ''' </summary>
    Public Event SavingToStorage As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="SavingToStorage"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnSavingToStorage(e As EventArgs)
        RaiseEvent SavingToStorage(Me, e)
    End Sub


    ''' <summary>
    ''' Occurs before a document is loading from extern storage.
    ''' </summary>
    Public Event LoadingFromStorage As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="LoadingFromStorage"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnLoadingFromStorage(e As EventArgs)
        RaiseEvent LoadingFromStorage(Me, e)
    End Sub


    ''' <summary>
    ''' Occurs before an unknown document is reloaded from disk. In order to avoid a UI interaction this notification should be handled.
    ''' </summary>
    Public Event FileReloading As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="FileReloading"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnFileReloading(e As EventArgs)
        RaiseEvent FileReloading(Me, e)
    End Sub


    ''' <summary>
    ''' Occurs when a document has been reloaded from disk.
    ''' </summary>
    Public Event FileReloaded As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="FileReloaded"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnFileReloaded(e As EventArgs)
        RaiseEvent FileReloaded(Me, e)
    End Sub


    ''' <summary>
    ''' Occurs before a cached ModelDoc2 object is destroyed. If new pointers are obtained during any callback function, then release these pointers here.
    ''' </summary>
    Public Event DestroyingModel As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="DestroyingModel"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnDestroyingModel(e As EventArgs)
        RaiseEvent DestroyingModel(Me, e)
    End Sub

    ''' <summary>
    ''' Occurs when this SolidDocument has been disposed.
    ''' </summary>
    Public Event Disposed As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Raises the <see cref="Disposed"/> event.
    ''' </summary>
    ''' <param name="e">A <see cref="EventArgs" /> that contains the event data.</param>
    Protected Overridable Sub OnDisposed(e As EventArgs)
        RaiseEvent Disposed(Me, e)
    End Sub

#End Region

End Class
