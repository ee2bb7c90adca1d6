' Reads a component element from the XML model and turns it into an opened SolidWorks document.
' Import asks the article locator for a file matching ComponentNumber and copies that file and its
' dependencies into the target directory. It then opens the copy invisibly and, when direct
' machining links exist and the article is a part, applies those machinings to it. The related
' machining lists act as a per-component library: AddRelatedMachining fills them and
' GetRelatedMachining and GetRelatedMachiningGroup look entries up by Id. Realize builds a
' variant-specific copy whose four link lists have been filtered and realized for one variant.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.IO
Imports Evvovo.Cape.SolidWorks.DocumentManager
Imports log4net

Namespace Schema

<Serializable>
<System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
<System.ComponentModel.DesignerCategory("code")>
<XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
<XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Component
    Inherits ReferenceableBXFObject
    Implements IImportableAndReferenceable, IMachiningHolder, IRelatedMachiningHolder, Components.IMachinable,
               Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.ITemplate(Of Component)

    ''' <summary>
    ''' The four link lists are created in the constructor and exposed only through read-only
    ''' properties, so XML deserialization adds items to these existing instances instead of
    ''' replacing them.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private machiningGroupLinksField As Collection(Of MachiningGroupLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private machiningLinksField As Collection(Of MachiningLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private relatedMachiningGroupLinksField As Collection(Of MachiningGroupLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private relatedMachiningLinksField As Collection(Of MachiningLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private componentNumberField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private modelKeyField As String

    ''' <summary>
    ''' One logger is shared by all instances; it records copy steps and dependencies that could not
    ''' be found.
    ''' </summary>
    Private Shared ReadOnly _log As ILog = CapeLog.GetLogger(GetType(Component))

    Public Overrides ReadOnly Property DisplayTypeName As String
        Get
            Return My.Resources.BxfTypeComponent
        End Get
    End Property

    ''' <summary>
    ''' Creating all four collections here means Import, the Specified properties and Realize can
    ''' call Count or enumerate them without checking for Nothing.
    ''' </summary>
    Public Sub New()
        machiningGroupLinksField = New Collection(Of MachiningGroupLink)()
        machiningLinksField = New Collection(Of MachiningLink)()
        relatedMachiningGroupLinksField = New Collection(Of MachiningGroupLink)()
        relatedMachiningLinksField = New Collection(Of MachiningLink)()
    End Sub

    ''' <summary>
    ''' Only the direct machining links decide whether machining is needed; related links are a
    ''' lookup library and do not count. The flag is passed to the locator so it can choose a
    ''' suitable article, and it is changed below when the found file cannot be machined.
    ''' </summary>
    Public Function Import(ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
        Dim requiresMachining = MachiningGroupLinks.Count <> 0 OrElse
                                MachiningLinks.Count <> 0

        Dim articlePath = ctx.BxfContext.ArticleLocator.Find(ctx, ComponentNumber, requiresMachining)

        ' An unresolved component number stops the import of this component with an exception
        ' rather than yielding an empty document.
        If articlePath Is Nothing Then
            Throw New InvalidOperationException(
                String.Format(My.Resources.FailedToFindArticle, ComponentNumber))
        End If

        If requiresMachining Then
            ' Machining is only applied to part files, and the extension test ignores case. For
            ' example, "Panel.SLDPRT" takes the machining path, while "Cabinet.sldasm" logs an
            ' error, clears the flag and is copied like an unmachined article.
            If ".sldprt".Equals(Path.GetExtension(articlePath), StringComparison.OrdinalIgnoreCase) Then
                articlePath = CopyToOutputDirForMachining(ctx, articlePath)
            Else
                ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Error,
                                       String.Format(My.Resources.CannotApplyMachiningsToAssemblies,
                                                     articlePath))
                ' Clearing the flag here keeps the ApplyAll call below from running on an
                ' assembly.
                requiresMachining = False
                articlePath = CopyToOutputDir(ctx, articlePath)
            End If
        Else
            articlePath = CopyToOutputDir(ctx, articlePath)
        End If

        ' The copy in the target directory is opened, not the located source, so machining and
        ' reference changes stay on the copy.
        Dim doc = ctx.BxfContext.SWApp.OpenDocumentInvisible(articlePath, True)
        ' The wrapper is created before machining and returned afterwards; machining changes the
        ' same opened document that the wrapper holds.
        Dim ret = SolidWorksUtils.CreateDocumentWrapper(doc)

        'in case we have to machine the article, we do this now
        If requiresMachining Then
            ' The cast relies on the extension check above, which keeps the flag set only for part
            ' files. This component is passed both as the holder of the machining links and as the
            ' holder of the related library.
            ImportUtils.ApplyAll(ctx, Me, DirectCast(doc, SolidPart), Nothing, Me)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns the first related machining link with a matching Id, so duplicates after the first
    ''' are never returned; a missing Id throws ArgumentException instead of returning Nothing.
    ''' </summary>
    Public Function GetRelatedMachining(refId As String) As MachiningLink
        Dim link = (From l In RelatedMachiningLinks
                    Where l.Id = refId).FirstOrDefault()

        If link Is Nothing Then
            Throw New ArgumentException(String.Format(My.Resources.FailedToFindMachiningInLibrary, refId), "refId")
        End If

        Return link
    End Function

    ''' <summary>
    ''' Same lookup as GetRelatedMachining, but over the related group links, with its own error
    ''' message.
    ''' </summary>
    Public Function GetRelatedMachiningGroup(refId As String) As MachiningGroupLink
        Dim groupLink = (From l In RelatedMachiningGroupLinks
                         Where l.Id = refId).FirstOrDefault()

        If groupLink Is Nothing Then
            Throw New ArgumentException(String.Format(My.Resources.FailedToFindMachiningGroupInLibrary, refId),
                                        "refId")
        End If

        Return groupLink
    End Function

    Public Sub AddRelatedMachining(machiningLink As IMachiningLink)
        'adds a machining link to the collection of machinings
        'in case the machining link is a group link the machining link gets added to the 
        'group machining links

        Dim groupLink = TryCast(machiningLink, MachiningGroupLink)

        If groupLink IsNot Nothing Then
            RelatedMachiningGroupLinks.Add(groupLink)
        Else
            ' Any link that is not a group link must be a MachiningLink, otherwise DirectCast
            ' throws InvalidCastException.
            RelatedMachiningLinks.Add(DirectCast(machiningLink, MachiningLink))
        End If
    End Sub

    ''' <summary>
    ''' Unlike CopyToOutputDir, this never reuses an existing file. For example,
    ''' "C:\lib\Panel.sldprt" with a first machining whose display name is "Drill" and Id is "m1"
    ''' becomes "PanelDrillm1.sldprt" in the target directory, and GetNonExistingFile moves to a
    ''' free name if that file is already taken.
    ''' </summary>
    Private Function CopyToOutputDirForMachining(ctx As ImportContext, articlePath As String) As String
        'in case the component requires machining we have to append the machining names to
        'the target file path so that we get unique file names for all variants of this
        'component. Furthermore the article would be overwritten by variants which we don't want.

        Dim targetFile = Path.GetFileNameWithoutExtension(
            articlePath) & PathUtils.SanitizeFileName(
            GetNameSuffix(ctx)) & Path.GetExtension(
            articlePath)

        Dim destPath = PathUtils.GetNonExistingFile(System.IO.Path.Combine(ctx.TargetDirectory, targetFile))

        _log.DebugFormat("Copying machined article '{0}' to '{1}'.", articlePath, destPath)
        CopyDependenciesToOutputDir(ctx, articlePath, destPath)

        Return destPath
    End Function

    ''' <summary>
    ''' Unmachined articles are copied once per target file name. Later components whose articles
    ''' map to the same target path open the copy that already exists, including its already
    ''' rewritten references.
    ''' </summary>
    Private Function CopyToOutputDir(ctx As ImportContext, articlePath As String) As String
        Dim destPath = ImportUtils.GetTargetFile(ctx, articlePath)

        'if we already have an article with the same name in the output directory
        'we must not copy again - we simply reuse what we already have.
        'Copying would cause a potential name clash that we currently can't resolve.

        If Not File.Exists(destPath) Then
            _log.DebugFormat("Copying article '{0}' and dependencies to '{1}'.", articlePath, destPath)
            CopyDependenciesToOutputDir(ctx, articlePath, destPath)
        End If

        Return destPath
    End Function

    ''' <summary>
    ''' Opens the source article through the Document Manager and copies each dependency into the
    ''' target directory. It rewrites each reference to that copy and finally writes the result to
    ''' targetPath.
    ''' </summary>
    Private Sub CopyDependenciesToOutputDir(ctx As ImportContext, articlePath As String,
                                            targetPath As String)
        'copy the dependencies to our directory and change the references 

        _log.DebugFormat("Copying dependencies of article '{0}' to export directory.", articlePath)
        ' The Using block disposes the document even when copying, replacing or saving throws.
        Using doc = ctx.BxfContext.DocMgr.OpenDocument(articlePath, True)
            'HINT: We should not include the document itself in the list of dependencies

            For Each dependency In doc.GetDependencies2(True, True).Files

                ' A missing dependency is logged and skipped, so its reference keeps pointing at
                ' the original location.
                If Not File.Exists(dependency) Then
                    _log.ErrorFormat("Failed to find dependency '{0}' for article '{1}'. " &
                                     "Components may be missing after import.", dependency, articlePath)
                    Continue For
                End If


                Dim targetPathOfDependency = ImportUtils.GetTargetFile(ctx, dependency)

                ' Dependencies already in the target directory are not copied again, so articles
                ' that share a dependency share one copy.
                If Not File.Exists(targetPathOfDependency) Then
                    _log.DebugFormat("Copying dependency '{0}' to '{1}'.", dependency, targetPathOfDependency)
                    File.Copy(dependency, targetPathOfDependency)
                End If

                ' The reference is replaced for both newly copied and already present
                ' dependencies, so the saved file always points into the target directory for
                ' every dependency that exists.
                doc.ReplaceReference(dependency, targetPathOfDependency)
            Next

            ' Saving must come before Close, otherwise the replaced references would be lost.
            doc.SaveAs(targetPath)
            doc.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the file-name suffix from the first machining that EnumerateMachinings yields, as
    ''' display name followed by Id, or only the Id when the display name is empty. With no
    ''' machining the suffix is empty, so the file keeps the article's name and only
    ''' GetNonExistingFile keeps it apart from other copies.
    ''' </summary>
    Private Function GetNameSuffix(ctx As ImportContext) As String
        'in order to get an acceptable result we simply use the name of the first machining
        'that can be resolved.

        'Get the first one
        Dim machingComponent = MachiningUtils.EnumerateMachinings(ctx, Me, True).FirstOrDefault()

        If machingComponent IsNot Nothing Then
            If Not String.IsNullOrEmpty(machingComponent.DisplayName) Then
                'we prefer the display name if possible
                Return machingComponent.DisplayName & machingComponent.Id
            Else
                Return machingComponent.Id
            End If
        Else
            Return String.Empty
        End If
    End Function

    Public Overrides Function CreateLink(idFactory As IIDFactory,
                                         ParamArray transforms() As Transformation) As ITransformableReferencingLink
        ' The link refers to this component by its Id and carries the given transforms.
        Return New ComponentLink(Me.Id, transforms)
    End Function

    Public Overrides Function ToString() As String
        'Component numbers are perfectly suited as identification in the log
        If ComponentNumber IsNot Nothing Then
            Return ComponentNumber
        Else
            Return MyBase.ToString()
        End If
    End Function

#Region "IRealizedSnippet Implementation"
    ''' <summary>
    ''' These Specified properties follow the XmlSerializer naming pattern, so an empty list is left
    ''' out of the written XML instead of producing an empty element.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningGroupLinksSpecified As Boolean
        Get
            Return MachiningGroupLinks.Count > 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningLinksSpecified As Boolean
        Get
            Return MachiningLinks.Count > 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property RelatedMachiningGroupLinksSpecified As Boolean
        Get
            Return RelatedMachiningGroupLinks.Count > 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property RelatedMachiningLinksSpecified As Boolean
        Get
            Return RelatedMachiningLinks.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' The private interface implementations return the same collections typed as IEnumerable, so
    ''' callers using the holder interfaces can read the links but cannot add to them through that
    ''' type.
    ''' </summary>
    Private ReadOnly Property MachiningGroupLinks_I As IEnumerable(Of MachiningGroupLink) Implements IMachiningHolder.MachiningGroupLinks
        Get
            Return MachiningGroupLinks
        End Get
    End Property

    Private ReadOnly Property MachiningLinks_I As IEnumerable(Of MachiningLink) Implements IMachiningHolder.MachiningLinks
        Get
            Return MachiningLinks
        End Get
    End Property

    Private ReadOnly Property RelatedMachiningGroupLinks_I As IEnumerable(Of MachiningGroupLink) Implements IRelatedMachiningHolder.RelatedMachiningGroupLinks
        Get
            Return RelatedMachiningGroupLinks
        End Get
    End Property

    Private ReadOnly Property RelatedMachiningLinks_I As IEnumerable(Of MachiningLink) Implements IRelatedMachiningHolder.RelatedMachiningLinks
        Get
            Return RelatedMachiningLinks
        End Get
    End Property

    ''' <summary>
    ''' Builds a new component for one variant. ComponentNumber, Description, Id and ModelKey are
    ''' carried over, and the Parameter objects are added to the new component by reference. Each of
    ''' the four link lists is filtered for the variant and realized through the solver into the
    ''' matching list of the new component. Keeping the same Id lets existing links still resolve to
    ''' the realized copy.
    ''' </summary>
    Public Function Realize(solver As Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.IFunctionResolver, [variant] As String) As Component Implements Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.ITemplate(Of Component).Realize
        Dim comp As New Component() With {.ComponentNumber = Me.ComponentNumber,
                                          .Description = Me.Description,
                                          .Id = Me.Id,
                                          .ModelKey = Me.ModelKey}

        For Each para In Me.Parameters
            comp.Parameters.Add(para)
        Next

        Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.RealizeAndAdd(Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.FilterForVariant(RelatedMachiningGroupLinks, [variant]),
                                           solver, [variant], comp.RelatedMachiningGroupLinks)

        Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.RealizeAndAdd(Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.FilterForVariant(RelatedMachiningLinks, [variant]),
                                           solver, [variant], comp.RelatedMachiningLinks)

        Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.RealizeAndAdd(Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.FilterForVariant(Me.MachiningGroupLinks, [variant]),
                                           solver, [variant], comp.MachiningGroupLinks)

        Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.RealizeAndAdd(Global.Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet.SnippetUtils.FilterForVariant(Me.MachiningLinks, [variant]),
                                           solver, [variant], comp.MachiningLinks)

        Return comp
    End Function

#End Region

    <XmlArrayItem("machiningGroupLink", IsNullable:=False)>
    <XmlArray("machiningGroupLinks")>
    Public ReadOnly Property MachiningGroupLinks As Collection(Of MachiningGroupLink)
        Get
            Return machiningGroupLinksField
        End Get
    End Property

    <XmlArrayItem("machiningLink", IsNullable:=False)>
    <XmlArray("machiningLinks")>
    Public ReadOnly Property MachiningLinks As Collection(Of MachiningLink)
        Get
            Return machiningLinksField
        End Get
    End Property

    <XmlArrayItem("machiningGroupLink", IsNullable:=False)>
    <XmlArray("relatedMachiningGroupLinks")>
    Public ReadOnly Property RelatedMachiningGroupLinks As Collection(Of MachiningGroupLink)
        Get
            Return relatedMachiningGroupLinksField
        End Get
    End Property

    <XmlArrayItem("machiningLink", IsNullable:=False)>
    <XmlArray("relatedMachiningLinks")>
    Public ReadOnly Property RelatedMachiningLinks As Collection(Of MachiningLink)
        Get
            Return relatedMachiningLinksField
        End Get
    End Property

    ''' <summary>
    ''' The component number is the key given to the article locator during Import and is also what
    ''' ToString shows in log messages.
    ''' </summary>
    <XmlAttribute("componentNumber")>
    Public Property ComponentNumber As String
        Get
            Return componentNumberField
        End Get
        Set(value As String)
            componentNumberField = value
        End Set
    End Property

    <XmlAttribute("modelKey")>
    Public Property ModelKey As String
        Get
            Return modelKeyField
        End Get
        Set(value As String)
            modelKeyField = value
        End Set
    End Property

End Class

End Namespace
