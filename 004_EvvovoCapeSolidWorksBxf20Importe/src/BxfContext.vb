' Holds the per-run state of a BXF import: the SolidWorks application, the owner window for
' dialogs, the root import directory, the article locator, whether new documents are shown, and
' one aggregated listener that carries all import messages. The five-argument constructor does the
' real setup. The other two constructors either fill it from plain settings or leave the directory
' and visibility at their defaults. CreateImportContext is called once a Bxf has been read and
' derives the per-file import context from it.
Imports System.IO
Imports System.Windows.Forms
Imports Evvovo.Cape.IO
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Listener
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Articles
Imports SW = SolidWorks.Interop.sldworks

Public Class BxfContext
    Inherits SwxContext
    Private ReadOnly _parentWindow As IWin32Window
    Private ReadOnly _rootImportDirectory As String
    Private _articleLocator As IArticleLocator
    Private ReadOnly _createVisible As Boolean
    Private ReadOnly _collectedListeners As New DelayedMessageListener()

    Public Sub New(ByVal swApp As SolidApplication, _
            ByVal rootImportDirectory As String, _
            ByVal articleDirectory As String, _
            ByVal createVisible As Boolean)
        ' swApp is passed twice, as the application and as the parent window, and the article
        ' directory is wrapped in an ItemPoolArticleLocator.
        Me.New(swApp, swApp, rootImportDirectory, _
            New ItemPoolArticleLocator(articleDirectory, True), _
            createVisible)
    End Sub

    Public Sub New(ByVal swApp As SolidApplication, ByVal articleLocator As IArticleLocator)
        ' This overload sets no root import directory, so RootImportDirectory stays Nothing and
        ' CreateVisible stays False.
        MyBase.New(swApp)
        _parentWindow = swApp
        SetArticleLocator(articleLocator)
    End Sub

    Public Sub New(ByVal swApp As SolidApplication, _
            ByVal parentWindow As IWin32Window, _
            ByVal rootImportDirectory As String, _
            ByVal articleLocator As IArticleLocator, _
            ByVal createVisible As Boolean)
        MyBase.New(swApp)
        _parentWindow = parentWindow
        _createVisible = createVisible
        SetArticleLocator(articleLocator)
        _rootImportDirectory = rootImportDirectory
    End Sub

    Public ReadOnly Property ParentWindow() As IWin32Window
        Get
            Return _parentWindow
        End Get
    End Property

    Public ReadOnly Property RootImportDirectory() As String
        Get
            Return _rootImportDirectory
        End Get
    End Property

    Public ReadOnly Property ArticleLocator() As IArticleLocator
        Get
            Return _articleLocator
        End Get
    End Property

    Public ReadOnly Property CreateVisible() As Boolean
        Get
            Return _createVisible
        End Get
    End Property

    Public Sub AddListener(ByVal listener As IImportListener)
        If listener Is Nothing Then Throw New ArgumentNullException("listener")
        ' All listeners are collected in one DelayedMessageListener, which the Listener property
        ' exposes as a single IImportListener.
        _collectedListeners.Add(listener)
    End Sub

    Public Function RemoveListener(ByVal listener As IImportListener) As Boolean
        If listener Is Nothing Then Throw New ArgumentNullException("listener")
        Return _collectedListeners.Remove(listener)
    End Function

    Friend ReadOnly Property Listener() As IImportListener
        Get
            Return _collectedListeners
        End Get
    End Property

    Private Sub SetArticleLocator(ByVal articleLocator As IArticleLocator)
        _articleLocator = articleLocator
        ' A locator that also implements IImportListener is registered automatically, so it
        ' receives the same import messages as the other listeners.
        Dim loc = TryCast(_articleLocator, IImportListener)
        If loc IsNot Nothing Then AddListener(loc)
    End Sub

    Public Function CreateImportContext(ByVal bxf As Bxf, ByVal bxfTitle As String) As ImportContext
        ' The units come from the BXF header, so lengths and angles are interpreted separately for
        ' each file.
        Dim unitTranslator As New UnitTranslator(bxf.Head.Unit, bxf.Head.AngularUnit)
        ' The per-file subdirectory is the root directory combined with the sanitized, trimmed BXF
        ' title, so files with different titles land in separate folders under the root.
        Dim subDirectory As String = Path.Combine(RootImportDirectory, _
            PathUtils.SanitizeDirectoryName(bxfTitle).Trim())
        Dim context = New ImportContext(Me, _
            unitTranslator, subDirectory, bxfTitle)

        context.IsDebug = True

        context.Register(bxf)

        Return context
    End Function

End Class
