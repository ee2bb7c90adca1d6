' Runs importables and machinings against a SolidWorks model and reports each step to the
' context's listener. Import and Apply wrap their work in an OnBeginImport/OnEndImport pair and
' swallow failures, so one bad item does not stop a batch. ApplyAll gathers machinings into a
' MachiningGroupBuilder before applying them together. CreateAssembly builds a new assembly from
' parts supplied by a callback, closes those part documents, and saves the assembly. The remaining
' helpers build output paths in ctx.TargetDirectory and map message levels to log4net.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.IO
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports Evvovo.Cape.Util.CapeLog
Imports log4net
Imports log4net.Core
Imports SolidWorks.Interop.sldworks

Friend NotInheritable Class ImportUtils

    Private Sub New()
    End Sub

    Private Shared ReadOnly _log As ILog = GetLogger(GetType(ImportUtils))

    ''' <summary>
    ''' Returns Nothing without telling the listener when the import is canceled. On an exception it
    ''' logs the error, ends the listener pair with False and the exception, and returns Nothing
    ''' instead of rethrowing.
    ''' </summary>
    Public Shared Function Import(ctx As ImportContext, importable As IImportable) As IDocumentWrapper
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If importable Is Nothing Then Throw New ArgumentNullException(NameOf(importable))
        Try
            If ctx.IsCanceled Then Return Nothing
            ctx.BxfContext.Listener.OnBeginImport(ctx, importable)
            Dim newDoc = importable.Import(ctx)
            ctx.BxfContext.Listener.OnEndImport(ctx, importable, True, Nothing)
            Return newDoc
        Catch ex As Exception
            _log.Error(String.Format(CultureInfo.CurrentUICulture, "Failed to import #{0} ({1}).", importable.DisplayId, importable.DisplayName), ex)
            ctx.BxfContext.Listener.OnEndImport(ctx, importable, False, ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The machining instance and its transform are created before the Try block, so the listener
    ''' pair only covers ApplyTo. The Finally block releases the COM transform whether ApplyTo
    ''' succeeds or fails.
    ''' </summary>
    Public Shared Sub Apply(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, parentTransform As IMathTransform, machining As IMachiningLink)
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If part Is Nothing Then Throw New ArgumentNullException(NameOf(part))
        If machining Is Nothing Then Throw New ArgumentNullException(NameOf(machining))
        If ctx.IsCanceled Then Return
        Dim machiningInstance = machining.GetMachiningInstance(ctx)
        Dim transform = DirectCast(machining, ITransformableLink).CreateTransform(ctx, parentTransform)
        Try
            ctx.BxfContext.Listener.OnBeginImport(ctx, machiningInstance)
            machiningInstance.ApplyTo(ctx, target, part, edge, transform)
            ctx.BxfContext.Listener.OnEndImport(ctx, machiningInstance, True, Nothing)
        Catch ex As Exception
            _log.Error(String.Format(CultureInfo.CurrentUICulture, My.Resources.FailedToApplyMachining, machining.ReferenceId), ex)
            ctx.BxfContext.Listener.OnEndImport(ctx, machiningInstance, False, ex)
        Finally
            If transform IsNot Nothing Then Marshal.ReleaseComObject(transform)
        End Try
    End Sub

    ''' <summary>
    ''' Group links are collected and applied before plain machining links, each in its own builder
    ''' pass.
    ''' </summary>
    Public Shared Sub ApplyAll(ctx As ImportContext, target As IMachinable, part As SolidPart, parentTransform As IMathTransform, machiningHolder As IMachiningHolder)
        ApplyAll(ctx, target, part, parentTransform, machiningHolder.MachiningGroupLinks)
        ApplyAll(ctx, target, part, parentTransform, machiningHolder.MachiningLinks)
    End Sub

    ''' <summary>
    ''' Each link's transform is built from parentTransform and added to one shared builder; nothing
    ''' touches the part until the loop ends. A failing link is reported as an error message and
    ''' skipped.
    ''' </summary>
    Public Shared Sub ApplyAll(ctx As ImportContext, target As IMachinable, part As SolidPart, parentTransform As IMathTransform, machinings As IEnumerable(Of IMachiningLink))
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If part Is Nothing Then Throw New ArgumentNullException(NameOf(part))
        If machinings Is Nothing Then Throw New ArgumentNullException(NameOf(machinings))
        Using groupBuilder As MachiningGroupBuilder = New MachiningGroupBuilder()
            For Each machining In machinings
                Dim transform As IMathTransform = Nothing
                Try
                    transform = DirectCast(machining, ITransformableLink).CreateTransform(ctx, parentTransform)
                    Dim machiningInstance = machining.GetMachiningInstance(ctx)
                    ' When this call succeeds, the transform goes to the collector and is not
                    ' released in this method.
                    machiningInstance.AddToCollector(ctx, groupBuilder, Nothing, transform)
                Catch ex As Exception
                    AddMessage(ctx.BxfContext, MessageLevel.[Error], $"Failed to add machining {machining.ReferenceId}.", ex)
                    If transform IsNot Nothing Then Marshal.ReleaseComObject(transform)
                End Try
            Next machining
            ' Cancellation is checked only after collecting. Returning here still disposes the
            ' builder through Using, and nothing is applied to the part.
            If ctx.IsCanceled Then Return
            groupBuilder.ApplyTo(ctx, target, part)
        End Using
    End Sub

    Public Shared Sub AddMessage(ctx As BxfContext, level As MessageLevel, message As String)
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        ctx.Listener.OnLog(level, message, Nothing)
    End Sub

    Public Shared Sub AddMessage(ctx As BxfContext, level As MessageLevel, message As String, cause As Exception)
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        ctx.Listener.OnLog(level, message, cause)
    End Sub

    ''' <summary>
    ''' When ArticleDirectory is null or empty, DefaultArticleDirectory is used. Either value has
    ''' environment variables such as %TEMP% expanded.
    ''' </summary>
    Public Shared Function GetArticleDirectory(options As IImportOptions) As String
        If String.IsNullOrEmpty(options.ArticleDirectory) Then
            Return Environment.ExpandEnvironmentVariables(options.DefaultArticleDirectory)
        Else
            Return Environment.ExpandEnvironmentVariables(options.ArticleDirectory)
        End If
    End Function

    ''' <summary>
    ''' The extension is appended as given, so it must include its dot. For example, id "12",
    ''' baseName "Panel" and extension ".sldprt" give TargetDirectory\12-Panel.sldprt. With an empty
    ''' id the result is TargetDirectory\Panel.sldprt. The combined name is then passed through
    ''' PathUtils.GetNonExistingFile.
    ''' </summary>
    Public Shared Function CreatePath(ctx As ImportContext, id As String, baseName As String, extension As String) As String
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If String.IsNullOrEmpty(baseName) Then Throw New ArgumentException("Base name may not be null or empty.", NameOf(baseName))
        If String.IsNullOrEmpty(extension) Then Throw New ArgumentException("Extension may not be null or empty.", NameOf(extension))

        Dim fileName As String
        If String.IsNullOrEmpty(id) Then
            fileName = Path.Combine(ctx.TargetDirectory, baseName & extension)
        Else
            fileName = Path.Combine(ctx.TargetDirectory, String.Format(CultureInfo.InvariantCulture, "{0}-{1}{2}", id, baseName, extension))
        End If
        Return PathUtils.GetNonExistingFile(fileName)
    End Function

    ''' <summary>
    ''' If DisplayName is empty, the runtime type name is used as the base name, and DisplayId
    ''' becomes the id prefix.
    ''' </summary>
    Public Shared Function CreatePath(ctx As ImportContext, importObject As IImportable, extension As String) As String
        Dim baseName = importObject.DisplayName
        If String.IsNullOrEmpty(baseName) Then baseName = importObject.[GetType]().Name
        Return CreatePath(ctx, importObject.DisplayId, baseName, extension)
    End Function

    Public Shared Function CreateAssembly(ctx As ImportContext, importedObject As IImportable, createPartsFunction As CreateAssemblyParts) As DocumentWrapper(Of SolidAssembly)
        ' The object is checked here because the lambda below runs only after the parts are
        ' created.
        If importedObject Is Nothing Then Throw New ArgumentNullException(NameOf(importedObject))
        ' The path is chosen once the parts are saved, so that none of them holds it.
        Return CreateAssembly(ctx, Function() CreatePath(ctx, importedObject, ".sldasm"), createPartsFunction)
    End Function


    ''' <summary>
    ''' The path is fixed in advance and checked for emptiness before any SolidWorks work begins.
    ''' </summary>
    Public Shared Function CreateAssembly(ctx As ImportContext, savePath As String, createPartsFunction As CreateAssemblyParts) As DocumentWrapper(Of SolidAssembly)
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If String.IsNullOrEmpty(savePath) Then Throw New ArgumentException("Target path is null or empty.", NameOf(savePath))
        Return CreateAssembly(ctx, Function() savePath, createPartsFunction)
    End Function

    ''' <summary>
    ''' Steps in order: create the empty assembly, ask the callback for parts, insert them, close
    ''' their documents, and only then compute the save path and save. On cancellation the new
    ''' assembly is returned unsaved and without parts.
    ''' </summary>
    Private Shared Function CreateAssembly(ctx As ImportContext, getSavePath As Func(Of String), createPartsFunction As CreateAssemblyParts) As DocumentWrapper(Of SolidAssembly)
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If createPartsFunction Is Nothing Then Throw New ArgumentNullException(NameOf(createPartsFunction))
        Dim newAssembly = SolidWorksUtils.CreateNewAssembly(ctx.BxfContext)
        Dim insertParts = createPartsFunction(ctx)
        If ctx.IsCanceled Then Return newAssembly
        ' A Nothing part sequence, or one that yields no component infos, still produces a saved
        ' assembly with no components.
        If insertParts IsNot Nothing Then
            ' The parts are enumerated once: the sequence imports them as it runs.
            insertParts = insertParts.ToArray()
            Dim infos = ImportedComponentInstance.ToComponentInfos(insertParts)
            If infos.Length > 0 Then
                Dim newComponents = newAssembly.Value.InsertComponents(infos)
                ApplyComponentModifications(ctx, insertParts, newComponents)
                ' The component list from InsertComponents holds COM references, so it is released
                ' once the part documents are closed.
                MarshalUtils.ReleaseComList(newComponents)
            End If
        End If
        newAssembly.SaveTo(getSavePath())
        Return newAssembly
    End Function

    ''' <summary>
    ''' Closes each inserted part's document by its file name after the part has been placed in the
    ''' assembly.
    ''' </summary>
    Private Shared Sub ApplyComponentModifications(ctx As ImportContext, insertParts As IEnumerable(Of ImportedComponentInstance), components As IEnumerable(Of Component2))
        For Each part In insertParts
            ctx.BxfContext.SWApp.CloseDocument(part.FileName)
        Next part
    End Sub

    ''' <summary>
    ''' If expectedType is given, the instance is checked with EnsureType before ImportOnce runs.
    ''' The link transform is built with no parent, so it holds only the link's own placement.
    ''' </summary>
    Public Shared Function ImportLinked(ctx As ImportContext, link As ITransformableReferencingLink, expectedType As Type) As ImportedComponentInstance
        If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
        If link Is Nothing Then Throw New ArgumentNullException(NameOf(link))
        Dim importableInstance = link.GetImportInstance(ctx)
        If expectedType IsNot Nothing Then importableInstance.EnsureType(expectedType)
        Dim newDoc = importableInstance.ImportOnce(ctx)
        Dim linkTransform = DirectCast(link, ITransformableLink).CreateTransform(ctx, Nothing)
        ' ArrayData is read into a Double array before the COM transform is released on the next
        ' line.
        Dim transform = If(linkTransform IsNot Nothing, DirectCast(linkTransform.ArrayData, Double()), Nothing)
        If linkTransform IsNot Nothing Then Marshal.ReleaseComObject(linkTransform)
        ' Returns Nothing when the import produced no document. Otherwise the component points at
        ' the imported file and carries the transform, which may be Nothing.
        Return If(newDoc IsNot Nothing, New ImportedComponentInstance(newDoc.Value.Path, transform), Nothing)
    End Function

    ''' <summary>
    ''' Any level other than Debug, Error or Warning, including Info, maps to log4net Info.
    ''' </summary>
    Friend Shared Function GetLogLevel(messageLevel As MessageLevel) As Level
        Select Case messageLevel
            Case MessageLevel.Debug
                Return Level.Debug
            Case MessageLevel.[Error]
                Return Level.[Error]
            Case MessageLevel.Warning
                Return Level.Warn
            Case Else
                Return Level.Info
        End Select
    End Function


    ''' <summary>
    ''' Keeps only the file name and drops the original folder, so D:\src\a.dxf becomes
    ''' TargetDirectory\a.dxf.
    ''' </summary>
    Public Shared Function GetTargetFile(ctx As ImportContext, originalFile As String) As String
        Return Path.Combine(ctx.TargetDirectory, Path.GetFileName(originalFile))
    End Function

    ''' <summary>
    ''' The callback receives the import context and returns the components to insert. The sequence
    ''' may import parts lazily as it is enumerated.
    ''' </summary>
    Public Delegate Function CreateAssemblyParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
End Class
