Imports System.IO
Imports System.Threading
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Forms
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Listener
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Articles
Imports SolidWorks.Interop.sldworks
Imports Res = Evvovo.Cape.SolidWorks.Bxf20.Importer.My.Resources.Resources

''' <summary>
''' SolidWorks (the stand-in) with the add-in loaded through its start, as the host example loads
''' it, and the import options pointing at folders of the test's own.
''' </summary>
Public NotInheritable Class AddinFixture
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID gives each fixture its own folder; Dispose deletes the folder with everything
    ''' imported into it.
    ''' </summary>
    Public ReadOnly Directory As String = Path.Combine(Path.GetTempPath(), "cape-bxf-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ArticleDirectory As String = Path.Combine(Directory, "Articles")
    Public ReadOnly ImportDirectory As String = Path.Combine(Directory, "Import")
    ''' <summary>
    ''' One application and one add-in are shared by all tests of the class through the fixture.
    ''' </summary>
    Public ReadOnly Application As New SldWorksClass()
    Public ReadOnly Addin As New BxfAddin()
    Private ReadOnly _options As New SettingsBackedImportOptions()
    ''' <summary>
    ''' Save writes the options to the user's settings, so the original values are kept here and
    ''' written back in Dispose.
    ''' </summary>
    Private ReadOnly _saved As Tuple(Of String, String, Boolean)

    Public Sub New()
        System.IO.Directory.CreateDirectory(ImportDirectory)
        System.IO.Directory.CreateDirectory(ArticleDirectory)
        ' The article files come from the Articles folder next to the sample file.
        For Each article In System.IO.Directory.GetFiles(Path.Combine(Path.GetDirectoryName(ImporterFilesTest.SamplePath), "Articles"))
            File.Copy(article, Path.Combine(ArticleDirectory, Path.GetFileName(article)))
        Next
        _saved = Tuple.Create(_options.ArticleDirectory, _options.ImportDirectory, _options.ImportVisible)
        _options.ArticleDirectory = ArticleDirectory
        _options.ImportDirectory = ImportDirectory
        ' The options are saved before the add-in is connected, so it runs against the test
        ' folders.
        _options.Save()
        Addin.ConnectToSW(Application, 1)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Teardown runs in reverse order of start: disconnect the add-in, exit the application,
        ' restore the options, then delete the folder.
        Addin.DisconnectFromSW()
        Application.ExitApp()
        _options.ArticleDirectory = _saved.Item1
        _options.ImportDirectory = _saved.Item2
        _options.ImportVisible = _saved.Item3
        _options.Save()
        System.IO.Directory.Delete(Directory, True)
    End Sub
End Class

''' <summary>
''' Tests in the same xUnit collection do not run in parallel, which these tests need because they
''' share the application and the saved settings.
''' </summary>
<Collection("Runtime")>
Public Class AddinImportTest
    Implements IClassFixture(Of AddinFixture)

    Private ReadOnly _fx As AddinFixture
    Private ReadOnly _app As SldWorksClass

    Public Sub New(fixture As AddinFixture)
        _fx = fixture
        _app = fixture.Application
    End Sub

    ''' <summary>
    ''' A copy of the sample under another title, changed by the given replacements.
    ''' </summary>
    Private Function WriteSample(title As String, ParamArray replacements As String()) As String
        ' Replacements come in pairs of old and new text; an odd count makes replacements(i + 1)
        ' throw IndexOutOfRangeException.
        Dim xml = File.ReadAllText(ImporterFilesTest.SamplePath)
        For i = 0 To replacements.Length - 1 Step 2
            xml = xml.Replace(replacements(i), replacements(i + 1))
        Next
        ' The title becomes the file name, and the import uses it as its folder under
        ' ImportDirectory, as Imported expects.
        Dim fileName = Path.Combine(_fx.Directory, title & ".bxf")
        File.WriteAllText(fileName, xml)
        Return fileName
    End Function

    Private Function Imported(title As String, fileName As String) As String
        Return Path.Combine(_fx.ImportDirectory, title, fileName)
    End Function

    ''' <summary>
    ''' What a user does with the next window of that kind: on another thread, waits until it is
    ''' shown and then runs the action on the window's own thread.
    ''' </summary>
    Private Shared Function OnNextWindow(Of T As Form)(action As Action(Of T), Optional typeName As String = Nothing) As Threading.Tasks.Task
        Return Threading.Tasks.Task.Run(
            Sub()
                ' The loop polls every 2 ms for up to 30 seconds.
                Dim deadline = Date.Now.AddSeconds(30)
                Do
                    ' A type name selects forms whose type can't be named here, such as the
                    ' message box form.
                    Dim window = System.Windows.Forms.Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (typeName Is Nothing OrElse f.GetType().Name = typeName))
                    If window IsNot Nothing Then
                        ' Invoke runs the action on the window's thread and waits for it, so
                        ' whatever the action stored is set once the task completes.
                        window.Invoke(action, window)
                        Return
                    End If
                    Thread.Sleep(2)
                Loop While Date.Now < deadline
                ' Wait rethrows this exception inside an AggregateException.
                Throw New TimeoutException("No window " & If(typeName, GetType(T).Name) & " was shown.")
            End Sub)
    End Function

    Private Shared Function Control(Of T As Control)(window As Form, name As String) As T
        ' The search is recursive and takes the first match; a name that isn't found throws
        ' IndexOutOfRangeException.
        Return CType(window.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>
    ''' The text of the status window that the import left open; closes it as the user does.
    ''' </summary>
    Friend Shared Function CloseStatusWindow() As String
        Dim text As String = Nothing
        ' The import leaves the status window open, so this waits until it has been read and
        ' closed.
        OnNextWindow(Of StatusForm)(
            Sub(window)
                text = Control(Of RichTextBox)(window, "LogRichTextBox").Text
                Control(Of Button)(window, "FormCloseButton").PerformClick()
            End Sub).Wait()
        Return text
    End Function

    ''' <summary>
    ''' Closes the next message box and hands back its text.
    ''' </summary>
    Private Shared Function OnNextMessageBox(closed As Action(Of String)) As Threading.Tasks.Task
        Return OnNextWindow(Of Form)(
            Sub(box)
                ' The text is read by reflection from the private field msgbox_text, because the
                ' form has no public property for it.
                closed(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
                box.Close()
            End Sub, "MessageBoxForm")
    End Function

    <Fact>
    Public Sub FileOpenImportsAnAssemblyPerNodeAndFunctionUnit()
        _app.FileOpen(ImporterFilesTest.SamplePath)
        Dim status = CloseStatusWindow()

        ' After the import, the Node assembly is the active document.
        Assert.Equal(Imported("Sample", "Node.sldasm"), CType(_app.ActiveDoc, ModelDoc2).GetPathName())
        ' Each component line holds the file and 16 transform values; the tenth to twelfth values
        ' are the translation, so here FU1 sits 1 along x in the Node.
        Assert.Contains($"Component: {Imported("Sample", "FU1-FU1.sldasm")}|1,0,0,0,1,0,0,0,1,1,0,0,1,0,0,0", File.ReadAllLines(Imported("Sample", "Node.sldasm")))
        Dim unit = File.ReadAllLines(Imported("Sample", "FU1-FU1.sldasm"))
        Assert.Contains($"Component: {Imported("Sample", "40100720GRIDGRID.sldprt")}|1,0,0,0,1,0,0,0,1,0,0,0,1,0,0,0", unit)
        ' Single with StartsWith checks the rotation, translation and scale but leaves the last
        ' three values unchecked.
        Assert.Single(unit, Function(l) l.StartsWith($"Component: {Imported("Sample", "40200560GROOVEGROOVE.sldprt")}|6.1230317691118863E-17,1,0,-1,6.1230317691118863E-17,0,0,0,1,0.018,0,0,1,"))
        Assert.Contains(String.Format(Res.ComponentImported, Res.BxfTypeFunctionUnit, "FU1", "FU1"), status)
        Assert.Contains(Res.LoadingArticles, File.ReadAllText(Imported("Sample", "Sample.log")))
        Assert.Contains("start SWX_ALL_BXFOeffnen", RecordingAppLogger.Calls)
    End Sub

    <Fact>
    Public Sub EachNodeOfTheSceneIsImportedOnce()
        ' A second node is appended after the first one, moved 2000 along x.
        _app.FileOpen(WriteSample("TwoNodes", "</node>", "</node><node><transformations><transformation translation=""2000 0 0"" /></transformations></node>"))
        CloseStatusWindow()

        ' The function unit assemblies are filtered out; the second node's assembly gets the
        ' suffix " (1)" because "Node.sldasm" already exists.
        Assert.Equal({"Node (1).sldasm", "Node.sldasm", "TwoNodes.sldasm"}, Directory.GetFiles(Imported("TwoNodes", ""), "*.sldasm").Select(Function(f) Path.GetFileName(f)).Where(Function(f) Not f.StartsWith("FU")).OrderBy(Function(f) f))
        Assert.Equal({$"Component: {Imported("TwoNodes", "Node.sldasm")}|1,0,0,0,1,0,0,0,1,0,0,0,1,0,0,0", $"Component: {Imported("TwoNodes", "Node (1).sldasm")}|1,0,0,0,1,0,0,0,1,0,0,0,1,0,0,0"},
                     File.ReadAllLines(Imported("TwoNodes", "TwoNodes.sldasm")).Where(Function(l) l.StartsWith("Component: ")))
    End Sub

    <Fact>
    Public Sub AChildNodeIsAnAssemblyOfItsOwnPlacedByItsParent()
        ' Two replacement pairs wrap the function unit links in a child node moved "0 500 0".
        _app.FileOpen(WriteSample("Nested", "<functionUnitLinks>", "<nodes><node><transformations><transformation translation=""0 500 0"" /></transformations><functionUnitLinks>", "</functionUnitLinks>", "</functionUnitLinks></node></nodes>"))
        CloseStatusWindow()

        Assert.Equal({$"Component: {Imported("Nested", "Node.sldasm")}|1,0,0,0,1,0,0,0,1,1,0,0,1,0,0,0"}, File.ReadAllLines(Imported("Nested", "Node (1).sldasm")).Where(Function(l) l.StartsWith("Component: ")))
        ' The translation 500 in the file becomes 0.5 in the transform, so lengths are divided by
        ' 1000.
        Assert.Equal({$"Component: {Imported("Nested", "FU1-FU1.sldasm")}|1,0,0,0,1,0,0,0,1,0,0.5,0,1,0,0,0"}, File.ReadAllLines(Imported("Nested", "Node.sldasm")).Where(Function(l) l.StartsWith("Component: ")))
    End Sub

    <Fact>
    Public Sub AMissingArticleFailsItsComponentAndTheImportGoesOn()
        ' The article number is changed so that one component's article can't be found.
        _app.FileOpen(WriteSample("Missing", "40200560", "40999999"))
        Dim status = CloseStatusWindow()

        Assert.Contains(String.Format(Res.FailedToFindArticle, "40999999"), status)
        Assert.EndsWith(Res.ImportCompletedWithErrors, status)
        ' FU1 keeps only its other component; the failed one adds no line.
        Assert.Single(File.ReadAllLines(Imported("Missing", "FU1-FU1.sldasm")), Function(l) l.StartsWith("Component: "))
    End Sub

    <Fact>
    Public Sub SchemaBreachesAreShownAndLoggedAndUnreadableFilesEndInAMessageBox()
        ' The unknown attribute colour breaks the schema, but the import still finishes and shows
        ' its status window.
        _app.FileOpen(WriteSample("Breach", "referenceId=""FU1""", "referenceId=""FU1"" colour=""red"""))
        Assert.Contains("'colour'", CloseStatusWindow())
        Assert.Contains("'colour'", File.ReadAllText(Imported("Breach", "Breach.log")))

        ' Broken.bxf is written with text that isn't BXF, and Absent.bxf is never created; both
        ' must end in a message box.
        For Each fileName In {Path.Combine(_fx.Directory, "Broken.bxf"), Path.Combine(_fx.Directory, "Absent.bxf")}
            File.WriteAllText(Path.Combine(_fx.Directory, "Broken.bxf"), "not a BXF file")
            Dim message As String = Nothing
            ' The watcher is started before FileOpen so it is already polling when the box appears
            ' during the open.
            Dim box = OnNextMessageBox(Sub(text) message = text)
            _app.FileOpen(fileName)
            box.Wait()
            ' The reason is formatted as empty, so only the text before it is compared.
            Assert.StartsWith(String.Format(Res.ImportFailed, Path.GetFileName(fileName), ""), message)
        Next
    End Sub

    <Fact>
    Public Sub AbortStopsTheImportBeforeTheNextComponent()
        ' The article index is a pipe that the user fills only after pressing Abort while the first
        ' component is imported, so the import waits for its article until then.
        Dim index = Path.Combine(_fx.ArticleDirectory, IndexedArticleLocator.IndexFileName)
        ' mkfifo makes the index a named pipe; reading it blocks until another process writes to
        ' it, which holds the import at its first article lookup.
        Process.Start("mkfifo", index).WaitForExit()
        Try
            Dim abort = Threading.Tasks.Task.Run(
                Sub()
                    Dim clicked = False
                    ' The status window can be found before its label names SIDE, so the lookup
                    ' repeats until it does.
                    Do Until clicked
                        OnNextWindow(Of StatusForm)(
                            Sub(window)
                                clicked = Control(Of Label)(window, "ImportStatusLabel").Text = String.Format(Res.ImportingComponent, "SIDE")
                                If clicked Then Control(Of Button)(window, "AbortImportButton").PerformClick()
                            End Sub).Wait()
                    Loop
                    ' Written by another process: Mono's file sharing rules refuse a second handle here.
                    Dim list = Path.Combine(_fx.Directory, "articles.list")
                    File.WriteAllLines(list, Directory.GetFiles(_fx.ArticleDirectory, "*.sldprt"))
                    ' The shell writes the list of article parts into the pipe, which releases the
                    ' waiting import.
                    Process.Start("sh", $"-c ""cat '{list}' > '{index}'""").WaitForExit()
                End Sub)
            _app.FileOpen(WriteSample("Aborted"))
            abort.Wait()

            Assert.Contains(Res.ImportWasCancelled, CloseStatusWindow())
            ' Only the part imported before Abort was copied.
            Assert.Single(Directory.GetFiles(Imported("Aborted", ""), "*.sldprt"))
            Assert.Single(File.ReadAllLines(Imported("Aborted", "FU1-FU1.sldasm")), Function(l) l.StartsWith("Component: "))
        Finally
            ' The pipe is removed so later imports don't find it in the article folder.
            File.Delete(index)
        End Try
    End Sub

    <Fact>
    Public Sub TheMenuItemImportsTheFileChosenInTheDialog()
        Dim fileName = WriteSample("Chosen")
        ' The dialog watcher is started before RunMenuItem so it is already running when the
        ' dialog opens.
        Dim choose = OnNextWindow(Of Form)(
            Sub(dialog)
                ' The exact type check and the DropDown style pick the file name box, not derived
                ' combo boxes.
                Dim name = AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                name.Text = fileName
                AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
            End Sub, "DialogForm")

        Assert.True(_app.RunMenuItem(Res.MenuImportFileSelect))
        choose.Wait()
        CloseStatusWindow()

        Assert.True(File.Exists(Imported("Chosen", "Node.sldasm")))
    End Sub

    <Fact>
    Public Sub TheOptionsDialogRejectsMissingDirectoriesAndSavesWhatTheNextImportUses()
        Dim otherImports = Path.Combine(_fx.Directory, "Other")
        Directory.CreateDirectory(otherImports)
        Dim shown As String = Nothing
        Dim rejected As String = Nothing
        ' The whole user sequence runs on one task, in the order a user would follow.
        Dim user = Threading.Tasks.Task.Run(
            Sub()
                OnNextWindow(Of OptionsForm)(
                    Sub(window)
                        ' The path is read before anything is changed, so it shows what the dialog
                        ' loaded.
                        shown = Control(Of Evvovo.Cape.Forms.Controls.DirectoryBrowseBox)(window, "ImportDirBrowseBox").SelectedPath
                        Control(Of Evvovo.Cape.Forms.Controls.DirectoryBrowseBox)(window, "ArticleDirBrowseBox").SelectedPath = Path.Combine(_fx.Directory, "Nowhere")
                        ' BeginInvoke posts the click, so this Invoke returns before OK opens its
                        ' message box; a direct click would block here until the box closed, with
                        ' no watcher yet running to close it.
                        window.BeginInvoke(New Action(AddressOf Control(Of Button)(window, "FormOKButton").PerformClick))
                    End Sub).Wait()
                ' The options window stays open after the rejection, so the next wait finds it
                ' again.
                OnNextMessageBox(Sub(text) rejected = text).Wait()
                OnNextWindow(Of OptionsForm)(
                    Sub(window)
                        Control(Of Evvovo.Cape.Forms.Controls.DirectoryBrowseBox)(window, "ArticleDirBrowseBox").SelectedPath = _fx.ArticleDirectory
                        Control(Of Evvovo.Cape.Forms.Controls.DirectoryBrowseBox)(window, "ImportDirBrowseBox").SelectedPath = otherImports
                        Control(Of Button)(window, "FormOKButton").PerformClick()
                    End Sub).Wait()
            End Sub)

        Assert.True(_app.RunMenuItem(Res.MenuShowOptions))
        user.Wait()
        _app.FileOpen(WriteSample("Elsewhere"))
        CloseStatusWindow()

        Assert.Equal(_fx.ImportDirectory, shown)
        Assert.Equal(Res.InvalidArticleDirectory, rejected)
        ' The next import goes to the directory that was just saved, in a folder named after the
        ' title.
        Assert.True(File.Exists(Path.Combine(otherImports, "Elsewhere", "Node.sldasm")))
        ' ImportDirectory is set back for later tests; the fixture restores the user's original
        ' values at the end.
        Dim options As New SettingsBackedImportOptions()
        options.ImportDirectory = _fx.ImportDirectory
        options.Save()
    End Sub

    <Fact>
    Public Sub TheOptionsDialogOnAFirstStartShowsAndSavesTheShippedDirectories()
        Dim settings = Evvovo.Cape.SolidWorks.Bxf20.Importer.My.MySettings.Default
        Dim configHome = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Dim temp = Environment.GetEnvironmentVariable("TEMP")
        Dim firstStart = Path.Combine(_fx.Directory, "FirstStart")
        Directory.CreateDirectory(Path.Combine(firstStart, "Bxf", "Articles"))
        ' Both variables are redirected to empty folders, so the settings are loaded as on a first
        ' start.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(firstStart, "config"))
        Environment.SetEnvironmentVariable("TEMP", firstStart)
        Try
            ' Reload reads the settings from the redirected location.
            settings.Reload()
            Dim shown As String = Nothing
            Dim user = OnNextWindow(Of OptionsForm)(
                Sub(window)
                    shown = Control(Of Evvovo.Cape.Forms.Controls.DirectoryBrowseBox)(window, "ArticleDirBrowseBox").SelectedPath
                    Control(Of Button)(window, "FormOKButton").PerformClick()
                End Sub)
            Assert.True(_app.RunMenuItem(Res.MenuShowOptions))
            user.Wait()
            ' Reloading again shows what the OK button saved.
            settings.Reload()

            Assert.Equal(settings.DefaultArticleDirectory, shown)
            Assert.Equal(settings.DefaultArticleDirectory, settings.ArticleDirectory)
        Finally
            ' The variables are restored and the settings reloaded, so later tests see the earlier
            ' settings.
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", configHome)
            Environment.SetEnvironmentVariable("TEMP", temp)
            settings.Reload()
        End Try
    End Sub

    <Fact>
    Public Sub ACallerHandsInItsOwnListenersAndArticleLocator()
        Dim recorder As New ImporterFilesTest.MessageRecorder()
        Dim memory As New log4net.Appender.MemoryAppender()
        ' A memory appender on the root logger captures what LoggerListener writes.
        Dim root = CType(CapeLog.GetRootLogger().Logger, log4net.Repository.Hierarchy.Logger)
        root.AddAppender(memory)
        Try
            Using swApp As New SolidApplication(_app, False),
                  context As New BxfContext(swApp, swApp, _fx.ImportDirectory, New CachedArticleLocatorDecorator(New DirectoryArticleLocator(_fx.ArticleDirectory, False)), False)
                Dim composite As New CompositeListener()
                composite.Add(recorder)
                context.AddListener(composite)
                context.AddListener(New LoggerListener())
                Dim bxf = New BxfFileReader(context).Read(WriteSample("Caller", "referenceId=""FU1""", "referenceId=""FU1"" colour=""red"""))
                Using importContext = context.CreateImportContext(bxf, "Caller")
                    bxf.Import(importContext)
                End Using
            End Using
        Finally
            root.RemoveAppender(memory)
        End Try

        Assert.Contains(recorder.Logged, Function(m) m.Item2.Contains("'colour'"))
        Assert.Contains(memory.GetEvents(), Function(e) e.RenderedMessage.Contains("'colour'"))
        ' With the caller's locator, both components of FU1 are imported.
        Assert.Equal(2, File.ReadAllLines(Imported("Caller", "FU1-FU1.sldasm")).Count(Function(l) l.StartsWith("Component: ")))

        Dim pick = Directory.CreateDirectory(Path.Combine(_fx.Directory, "Pick")).FullName
        For Each name In {"A.sldprt", "A.sldasm", "B.slddrw"}
            ' Empty files are enough here, since each case differs only by file name and
            ' extension.
            File.WriteAllText(Path.Combine(pick, name), "")
        Next
        Dim locator As New CachedArticleLocatorDecorator(New DirectoryArticleLocator(pick, False))
        ' For the same name "A", preferPart True finds the part file and False finds the assembly.
        Assert.Equal({"A.sldprt", "A.sldasm"}, {True, False}.Select(Function(preferPart) Path.GetFileName(locator.Find(Nothing, "A", preferPart))))
        ' B exists only as a drawing, so no file is found.
        Assert.Null(locator.Find(Nothing, "B", True))
    End Sub

    ''' <summary>
    ''' Controls holds only direct children, so the walk recurses, depth-first, each parent before
    ''' its children.
    ''' </summary>
    Private Shared Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function
End Class
