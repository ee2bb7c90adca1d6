Namespace Managed
''' <summary>
''' Wraps one open document. It also exposes the same preference calls as ISWApplication through
''' ISolidPreferenceHandler.
''' </summary>
Public Interface ISWDocument
    Inherits ISolidPreferenceHandler

    ''' <summary>
    ''' Gets the <see cref="ISWApplication"/> object that owns this document.
    ''' </summary>
    ReadOnly Property Application As ISWApplication

    ReadOnly Property Model As Global.SolidWorks.Interop.sldworks.ModelDoc2

    ReadOnly Property Extension As Global.SolidWorks.Interop.sldworks.ModelDocExtension

    ''' <summary>
    ''' Gets the path to the document (relative to disk).
    ''' </summary>
    ReadOnly Property Path As String

    ''' <summary>
    ''' Gets the title of the document used for display purposes.
    ''' </summary>
    ReadOnly Property Title As String

    Sub Close()

    Sub Save()
    Sub Save(ByVal path As String)
    Sub Save(ByVal path As String, ByVal asCopy As Boolean)

    ''' <summary>
    ''' Both overloads return a Boolean, and callers should check it before relying on the reloaded
    ''' state.
    ''' </summary>
    Function Reload() As Boolean
    Function Reload(ByVal asReadOnly As Boolean, ByVal discardChanges As Boolean) As Boolean

    ''' <summary>
    ''' Prevents/Enables the graphics from updating.
    ''' </summary>
    ''' <param name="enabled"></param>
    Sub ToggleGraphicsUpdate(ByVal enabled As Boolean)

    ''' <summary>
    ''' Prevents/Enables the sketch from updating.
    ''' </summary>
    ''' <param name="enabled"></param>
    Sub ToggleSketchUpdate(ByVal enabled As Boolean)

    ''' <summary>
    ''' Handlers receive empty EventArgs, so any document detail must come from the sender.
    ''' </summary>
    Event Disposing As EventHandler(Of EventArgs)
    Event Disposed As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Occurs when the document was modified.
    ''' </summary>
    Event Modified As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Occurs before the document is saved; a handler may redirect a SaveAs or take over the save.
    ''' </summary>
    Event Saving As EventHandler(Of Events.DocumentSavingEventArgs)
End Interface
End Namespace
