Imports System.Globalization
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.SolidWorks.Managed.Events
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Managed
    ''' <summary>
    ''' Represents all interactions with a <see cref="ModelDoc2"/>. One instance exists per model
    ''' (see <see cref="SWApplication.GetDocument(ModelDoc2)"/>); it disposes itself when SolidWorks
    ''' destroys the model.
    ''' </summary>
    Public MustInherit Class SWDocument
        Implements ISWDocument, IDisposable

        ''' <summary>
        ''' The application this document belongs to; Close goes through its Swx to close the model.
        ''' </summary>
        Private ReadOnly _application As ISWApplication
        ''' <summary>
        ''' Not ReadOnly because Reuse swaps in a reloaded model; Path, Title and Extension read it
        ''' on every call, so they follow the swap.
        ''' </summary>
        Private _model As ModelDoc2
        ''' <summary>
        ''' Watches the current model for destruction; it is replaced together with _model in Reuse
        ''' and detached in Dispose.
        ''' </summary>
        Private _eventWrapper As DisposeEventWrapper
        ''' <summary>
        ''' Set once Dispose has run, so a second Dispose raises no events and detaches nothing.
        ''' </summary>
        Private _disposedValue As Boolean

        Protected Sub New(application As ISWApplication, model As ModelDoc2)
            If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
            If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
            _application = application
            ' HandleModify reads _model to choose its event, so the field is set first.
            _model = model
            ' CreateEventWrapper is overridden in a derived class and runs here before that
            ' class's constructor body, so an override must not rely on fields that body sets.
            _eventWrapper = CreateEventWrapper()
            _eventWrapper.Attach()
            ' Subscribes Modified to the model's change notification; this subscription and the
            ' attached wrapper are both undone in Dispose.
            HandleModify(True)
        End Sub

        ''' <summary>
        ''' Creates the document wrapper that fits the kind of <paramref name="model"/>.
        ''' </summary>
        Friend Shared Function Create(application As ISWApplication, model As ModelDoc2) As SWDocument
            ' Chooses the wrapper class by the model's COM type; a model that is none of part,
            ' assembly or drawing throws ArgumentException, and application is checked by the
            ' constructor.
            If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
            If TypeOf model Is PartDoc Then
                Return New SWPart(application, model)
            ElseIf TypeOf model Is AssemblyDoc Then
                Return New SWAssembly(application, model)
            ElseIf TypeOf model Is DrawingDoc Then
                Return New SWDrawing(application, model)
            End If
            Throw New ArgumentException(My.Resources.UnknownDocumentType, NameOf(model))
        End Function

        ''' <summary>
        ''' Creates the wrapper that disposes this document when SolidWorks destroys its model.
        ''' </summary>
        Friend MustOverride Function CreateEventWrapper() As DisposeEventWrapper

        ''' <summary>
        ''' Makes this document represent <paramref name="model"/>, e.g. the model SolidWorks loaded
        ''' anew on a reload; the destroy notification moves along.
        ''' </summary>
        Protected Sub Reuse(model As ModelDoc2)
            If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
            ' The same model needs no swap; going on would detach and reattach the same handlers
            ' for nothing.
            If model Is _model Then Return
            ' The old subscriptions are removed while _model still holds the old model, since
            ' HandleModify unsubscribes from whatever _model is.
            _eventWrapper.Dettach()
            HandleModify(False)
            _model = model
            ' A fresh wrapper and a new modify subscription then follow the new model.
            _eventWrapper = CreateEventWrapper()
            _eventWrapper.Attach()
            HandleModify(True)
        End Sub

#Region "Properties"
        Public ReadOnly Property Application As ISWApplication Implements ISWDocument.Application
            Get
                Return _application
            End Get
        End Property

        Public ReadOnly Property Model As ModelDoc2 Implements ISWDocument.Model
            Get
                Return _model
            End Get
        End Property

        Public ReadOnly Property Extension As ModelDocExtension Implements ISWDocument.Extension
            Get
                Return _model.Extension
            End Get
        End Property

        Public ReadOnly Property Path As String Implements ISWDocument.Path
            Get
                ' Read from the current model on each call, so the value follows a save as or a
                ' Reuse.
                Return _model.GetPathName()
            End Get
        End Property

        Public ReadOnly Property Title As String Implements ISWDocument.Title
            Get
                Return _model.GetTitle()
            End Get
        End Property
#End Region

#Region "Methods"
        ''' <summary>
        ''' Closes the document in SolidWorks; SolidWorks' destroy notification then disposes this
        ''' instance.
        ''' </summary>
        Public Sub Close() Implements ISWDocument.Close
            ' CloseDoc takes the title; this instance is disposed later by the destroy
            ' notification, not by this call.
            _application.Swx.CloseDoc(Title)
        End Sub

        Public Sub Save() Implements ISWDocument.Save
            ' Handlers of Saving see the document's own path here, and setting Handled skips the
            ' save entirely.
            Dim e As New DocumentSavingEventArgs(Path, False)
            OnSaving(e)
            If e.Handled Then Return
            Dim errors As Integer, warnings As Integer
            ' Save3 reports failure as False, with error and warning codes in its out parameters,
            ' which go into the exception as swFileSaveError_e and swFileSaveWarning_e.
            If Not _model.Save3(swSaveAsOptions_e.swSaveAsOptions_Silent, errors, warnings) Then
                Throw New SolidWorksSaveException(Path, CType(errors, swFileSaveError_e), CType(warnings, swFileSaveWarning_e))
            End If
        End Sub

        Public Sub Save(path As String) Implements ISWDocument.Save
            ' Saves as path, not as a copy, so afterwards the model takes the new path.
            Save(path, False)
        End Sub

        ''' <summary>
        ''' Saves the document as <paramref name="path"/>, or a copy of it there; a handler of
        ''' <see cref="Saving"/> may redirect the path or take over the save.
        ''' </summary>
        Public Sub Save(path As String, asCopy As Boolean) Implements ISWDocument.Save
            Dim e As New DocumentSavingEventArgs(path, True)
            OnSaving(e)
            If e.Handled Then Return
            Dim options As swSaveAsOptions_e = swSaveAsOptions_e.swSaveAsOptions_Silent
            ' For example, asCopy True gives Silent Or Copy, which writes the file but leaves the
            ' document at its own path.
            If asCopy Then options = options Or swSaveAsOptions_e.swSaveAsOptions_Copy
            Dim errors As Integer, warnings As Integer
            Dim modelExtension As ModelDocExtension = _model.Extension
            Try
                ' The file is saved to e.Path, not to path, so a handler's redirect takes effect;
                ' the exception gets both the document's path and the target.
                If Not modelExtension.SaveAs(e.Path, CInt(swSaveAsVersion_e.swSaveAsCurrentVersion), CInt(options), Nothing, errors, warnings) Then
                    Throw New SolidWorksSaveException(Me.Path, e.Path, CType(errors, swFileSaveError_e), CType(warnings, swFileSaveWarning_e))
                End If
            Finally
                ' Released in Finally so that the extension reference is let go when SaveAs fails
                ' too.
                Marshal.ReleaseComObject(modelExtension)
            End Try
        End Sub

        Public Function Reload() As Boolean Implements ISWDocument.Reload
            ' Keeps the current read-only state and does not discard unsaved changes.
            Return Reload(_model.IsOpenedReadOnly(), False)
        End Function

        ''' <summary>
        ''' Reloads the document from its file; True when SolidWorks reports no error.
        ''' </summary>
        Public Overridable Function Reload(asReadOnly As Boolean, discardChanges As Boolean) As Boolean Implements ISWDocument.Reload
            ' Reloads from the model's own path; any result other than swReloadOkay gives False.
            Return _model.ReloadOrReplace(asReadOnly, _model.GetPathName(), discardChanges) = swComponentReloadError_e.swReloadOkay
        End Function

        Public Overridable Sub ToggleGraphicsUpdate(enabled As Boolean) Implements ISWDocument.ToggleGraphicsUpdate
            ' ActiveView may be Nothing; then only the feature tree is switched.
            Dim view As ModelView = DirectCast(_model.ActiveView, ModelView)
            If view IsNot Nothing Then
                view.EnableGraphicsUpdate = enabled
                Marshal.ReleaseComObject(view)
            End If
            Dim featureManager As FeatureManager = _model.FeatureManager
            If featureManager IsNot Nothing Then
                ' The tree and its window are switched together, so both are either off or on.
                featureManager.EnableFeatureTree = enabled
                featureManager.EnableFeatureTreeWindow = enabled
                Marshal.ReleaseComObject(featureManager)
            End If
        End Sub

        Public Overridable Sub ToggleSketchUpdate(enabled As Boolean) Implements ISWDocument.ToggleSketchUpdate
            Dim sketchManager As SketchManager = _model.SketchManager
            If sketchManager IsNot Nothing Then
                ' With updates off, AddToDB puts sketch entities straight into the model and
                ' DisplayWhenAdded hides them as they are added; turning updates on reverses both.
                sketchManager.AddToDB = Not enabled
                sketchManager.DisplayWhenAdded = enabled
                Marshal.ReleaseComObject(sketchManager)
            End If
        End Sub
#End Region

#Region "Preferences"
        Public Function GetPreference(preference As swUserPreferenceStringValue_e) As String Implements ISolidPreferenceHandler.GetPreference
            ' The preference getters and setters read and write the model's own document settings,
            ' not the application's.
            Return _model.GetUserPreferenceStringValue(preference)
        End Function

        Public Function GetPreference(preference As swUserPreferenceDoubleValue_e) As Double Implements ISolidPreferenceHandler.GetPreference
            Return _model.GetUserPreferenceDoubleValue(preference)
        End Function

        Public Function GetPreference(preference As swUserPreferenceIntegerValue_e) As Integer Implements ISolidPreferenceHandler.GetPreference
            Return _model.GetUserPreferenceIntegerValue(preference)
        End Function

        Public Function GetPreference(preference As swUserPreferenceToggle_e) As Boolean Implements ISolidPreferenceHandler.GetPreference
            Return _model.GetUserPreferenceToggle(preference)
        End Function

        ''' <summary>
        ''' Model documents have no string-list preferences.
        ''' </summary>
        Public Function GetPreference(preference As swUserPreferenceStringListValue_e) As IEnumerable(Of String) Implements ISolidPreferenceHandler.GetPreference
            ' String-list preferences throw in both directions here; the setter below does the
            ' same.
            Throw New NotSupportedException(My.Resources.ModelDocStringListPreferenceNotSupported)
        End Function

        Public Function SetPreference(preference As swUserPreferenceStringValue_e, value As String) As Boolean Implements ISolidPreferenceHandler.SetPreference
            Return _model.SetUserPreferenceStringValue(preference, value)
        End Function

        Public Function SetPreference(preference As swUserPreferenceDoubleValue_e, value As Double) As Boolean Implements ISolidPreferenceHandler.SetPreference
            Return _model.SetUserPreferenceDoubleValue(preference, value)
        End Function

        Public Function SetPreference(preference As swUserPreferenceIntegerValue_e, value As Integer) As Boolean Implements ISolidPreferenceHandler.SetPreference
            Return _model.SetUserPreferenceIntegerValue(preference, value)
        End Function

        Public Sub SetPreference(preference As swUserPreferenceToggle_e, value As Boolean) Implements ISolidPreferenceHandler.SetPreference
            ' SetUserPreferenceToggle returns no result, so unlike the other setters this one
            ' reports nothing.
            _model.SetUserPreferenceToggle(preference, value)
        End Sub

        Public Sub SetPreference(preference As swUserPreferenceStringListValue_e, value As IEnumerable(Of String)) Implements ISolidPreferenceHandler.SetPreference
            Throw New NotSupportedException(My.Resources.ModelDocStringListPreferenceNotSupported)
        End Sub
#End Region

#Region "Events"
        Public Event Disposing As EventHandler(Of EventArgs) Implements ISWDocument.Disposing
        Public Event Disposed As EventHandler(Of EventArgs) Implements ISWDocument.Disposed
        Public Event Modified As EventHandler(Of EventArgs) Implements ISWDocument.Modified
        Public Event Saving As EventHandler(Of DocumentSavingEventArgs) Implements ISWDocument.Saving

        ''' <summary>
        ''' All handlers get the same e, so a path or Handled set by one of them is seen by the
        ''' save; a derived class can override this to act before or instead of them.
        ''' </summary>
        Protected Overridable Sub OnSaving(e As DocumentSavingEventArgs)
            RaiseEvent Saving(Me, e)
        End Sub

        ''' <summary>
        ''' SolidWorks reports a change of the model: Modified is raised.
        ''' </summary>
        Private Function ModelModified() As Integer
            ' The return value is the Integer that the notification delegate needs; 0 is returned
            ' in every case.
            RaiseEvent Modified(Me, EventArgs.Empty)
            Return 0
        End Function

        Private Sub HandleModify(attach As Boolean)
            ' ModifyNotify is declared separately on PartDoc, AssemblyDoc and DrawingDoc, so each
            ' kind needs its own cast; attach True subscribes, False unsubscribes, and any other
            ' model is left alone.
            If TypeOf _model Is PartDoc Then
                Dim part = DirectCast(_model, PartDoc)
                If attach Then AddHandler part.ModifyNotify, AddressOf ModelModified Else RemoveHandler part.ModifyNotify, AddressOf ModelModified
            ElseIf TypeOf _model Is AssemblyDoc Then
                Dim assembly = DirectCast(_model, AssemblyDoc)
                If attach Then AddHandler assembly.ModifyNotify, AddressOf ModelModified Else RemoveHandler assembly.ModifyNotify, AddressOf ModelModified
            ElseIf TypeOf _model Is DrawingDoc Then
                Dim drawing = DirectCast(_model, DrawingDoc)
                If attach Then AddHandler drawing.ModifyNotify, AddressOf ModelModified Else RemoveHandler drawing.ModifyNotify, AddressOf ModelModified
            End If
        End Sub
#End Region

#Region "IDisposable"
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    ' Disposing is raised before the unsubscriptions and Disposed after them, so
                    ' Disposing handlers run while the document is still subscribed.
                    RaiseEvent Disposing(Me, EventArgs.Empty)
                    _eventWrapper.Dettach()
                    HandleModify(False)
                    RaiseEvent Disposed(Me, EventArgs.Empty)
                End If
                ' Set also when disposing is False, so a later Dispose(True) does nothing.
                _disposedValue = True
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Tells the runtime that a finalizer, if a derived class declares one, need not run.
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
