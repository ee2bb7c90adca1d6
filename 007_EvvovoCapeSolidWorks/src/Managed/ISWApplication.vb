Imports System.Windows.Forms

Namespace Managed
''' <summary>
''' Contract for the running SOLIDWORKS session. It is also an IWin32Window, so it can be passed as
''' the owner of Windows Forms dialogs. It reads and writes preferences through
''' ISolidPreferenceHandler.
''' </summary>
Public Interface ISWApplication
    Inherits ISolidPreferenceHandler
    Inherits IWin32Window

    ''' <summary>
    ''' Gets a reference to the SOLIDWORKS application.
    ''' </summary>
    ReadOnly Property Swx As Global.SolidWorks.Interop.sldworks.SldWorks

    ''' <summary>
    ''' Gets the active document.
    ''' </summary>
    ReadOnly Property ActiveDocument As ISWDocument

    ''' <summary>
    ''' Gets the <see cref="ISWDocument"/> based on the specified <paramref name="path"/>. If the document is currently not open, <c>null</c> is returned.
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    Function GetDocument(ByVal path As String) As ISWDocument

    ''' <summary>
    ''' Gets the <see cref="ISWDocument"/> based on the specified <paramref name="title"/>. If the document is currently not open, <c>null</c> is returned.
    ''' </summary>
    ''' <param name="title"></param>
    ''' <returns></returns>
    Function GetDocumentByTitle(ByVal title As String) As ISWDocument

    ''' <summary>
    ''' Gets the <see cref="ISWDocument"/> based on the specified <paramref name="model"/>. If the document is currently not open, <c>null</c> is returned.
    ''' </summary>
    ''' <param name="model"></param>
    ''' <returns></returns>
    Function GetDocument(ByVal model As Global.SolidWorks.Interop.sldworks.ModelDoc2) As ISWDocument

    ''' <summary>
    ''' Enumerates through documents in SOLIDWORKS. If <paramref name="includeInvisible"/> is enabled, then
    ''' all documents, hidden or shown, are enumerated. Otherwise, only those documents for windows that are visible
    ''' are returned.
    ''' </summary>
    ''' <param name="includeInvisible"></param>
    ''' <returns></returns>
    Function EnumerateDocuments(ByVal includeInvisible As Boolean) As IEnumerable(Of ISWDocument)

    ''' <summary>
    ''' Opens the specified document.
    ''' </summary>
    ''' <param name="path">Path of the file to open.</param>
    ''' <param name="openReadOnly">Indicates whether the document should be opened as read only, overriding the documents property.</param>
    ''' <returns></returns>
    Function Open(ByVal path As String, ByVal openReadOnly As Boolean) As ISWDocument

    ''' <summary>
    ''' Gets or sets whether SOLIDWORKS is running in out of process mode.
    ''' </summary>
    Property OutOfProcessMode As Boolean

    ''' <summary>
    ''' Disposing and Disposed form the usual .NET pair of notices: one comes before release and one
    ''' after.
    ''' </summary>
    Event Disposing As EventHandler(Of EventArgs)
    Event Disposed As EventHandler(Of EventArgs)
    ''' <summary>
    ''' Handlers receive only empty EventArgs, so they must read ActiveDocument again to learn which
    ''' document is now active.
    ''' </summary>
    Event ActiveDocumentChanged As EventHandler(Of EventArgs)

    ''' <summary>
    ''' Occurs after SolidWorks opened a document.
    ''' </summary>
    Event DocumentOpened As EventHandler(Of Events.DocumentOpenedEventArgs)
End Interface
End Namespace
