' Root bxf2 document, made of a head, a scene and a library. Import ensures the target directory
' exists and tells the listener that the import has started. It then imports the content and tells
' the listener it has finished, whether or not an error occurred. ImportContent imports a single
' scene node straight into its own document. Any other node count is wrapped in an assembly that
' CreateScenes fills lazily. The resulting document is activated and zoomed, then disposed.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.Util

Namespace Schema
  <Serializable()> _
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
  <DesignerCategory("code")> _
  <XmlType("bxf", AnonymousType:=True, [Namespace]:="http://www.evvovo.com/bxf2")> _
  <XmlRoot("bxf", [Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=False)> _
  Public Class Bxf

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private headField As Head

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private sceneField As Scene

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private libraryField As Library

    Private Shared ReadOnly _log As log4net.ILog = CapeLog.GetLogger(GetType(Bxf))

    Public Sub New()
      Me.New(New Head(), New Library())
    End Sub

    Public Sub New(unit As Unit)
      Me.New(New Head(unit), New Library())
    End Sub

    ''' <summary>
    ''' Every constructor ends here, so Scene is never Nothing on a newly constructed instance.
    ''' </summary>
    Public Sub New(head As Head, library As Library)
      Me.Head = head
      Me.Library = library
      Me.Scene = New Scene()
    End Sub

    ''' <summary>
    ''' Exceptions from the content import are logged and swallowed, so callers only learn of the
    ''' end through OnFinished, which runs on both paths.
    ''' </summary>
    Public Sub Import(ctx As ImportContext)
      If Not Directory.Exists(ctx.TargetDirectory) Then
        Directory.CreateDirectory(ctx.TargetDirectory)
      End If
      ctx.BxfContext.Listener.OnStart(ctx)
      Try
        Me.ImportContent(ctx)
        ctx.BxfContext.Listener.OnFinished(ctx)
      Catch ex As Exception
        _log.Error("Failed to import BXF.", ex)
        ctx.BxfContext.Listener.OnFinished(ctx)
      End Try
    End Sub

    Private Sub ImportContent(ctx As ImportContext)
      Dim result As IDocumentWrapper = Nothing
      Try
        ' Exactly one node is imported as its own document; zero or several nodes go into a new
        ' assembly.
        If Me.Scene.Nodes.Count = 1 Then
          result = ImportUtils.Import(ctx, Me.Scene.Nodes(0))
        Else
          ' A title of "Kitchen" gives "Kitchen.sldasm" in the target directory; an empty or
          ' Nothing title gives "BXF.sldasm".
          Dim name As String = (If(String.IsNullOrEmpty(ctx.Title), "BXF", ctx.Title)) & ".sldasm"
          Dim targetFile As String = Path.Combine(ctx.TargetDirectory, name)
          result = ImportUtils.CreateAssembly(ctx, targetFile, AddressOf Me.CreateScenes)
        End If
        If result IsNot Nothing Then
          ctx.BxfContext.SWApp.SetActiveDocument(result.Value)
          result.Value.Model.ViewZoomtofit2()
        End If
      Finally
        ' Disposing in Finally releases the document wrapper even when activation or zooming
        ' throws.
        If result IsNot Nothing Then result.Dispose()
      End Try
    End Sub

    <XmlElement("head")> _
    Public Property Head() As Head
      Get
        Return Me.headField
      End Get
      Set(ByVal value As Head)
        Me.headField = value
      End Set
    End Property

    <XmlElement("scene")> _
    Public Property Scene() As Scene
      Get
        Return Me.sceneField
      End Get
      Set(ByVal value As Scene)
        Me.sceneField = value
      End Set
    End Property

    <XmlElement("library")> _
    Public Property Library() As Library
      Get
        Return Me.libraryField
      End Get
      Set(ByVal value As Library)
        Me.libraryField = value
      End Set
    End Property

    ''' <summary>
    ''' Runs lazily as the assembly builder enumerates it, and stops early once the context is
    ''' canceled. Each imported document is disposed when the iterator resumes after the yield. The
    ''' component instance therefore keeps only the document path, with Nothing as its second
    ''' argument.
    ''' </summary>
    Private Iterator Function CreateScenes(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
      For Each node In Me.Scene.Nodes
        If ctx.IsCanceled Then Exit For

        Using doc = ImportUtils.Import(ctx, node)
          Yield New ImportedComponentInstance(doc.Value.Path, Nothing)
        End Using
      Next
    End Function
  End Class
End Namespace
