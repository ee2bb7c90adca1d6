Imports System.IO
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Extension
Imports Evvovo.Cape.SolidWorks.Managed
Imports Evvovo.Cape.SolidWorks.Managed.Events
Imports Evvovo.Cape.SolidWorks.Util
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' The jobs 007 offers its callers beyond documents, on the SolidWorks stand-in.
''' </summary>
<Collection("Runtime")>
Public Class SolidWorksJobsTest
    Implements IClassFixture(Of SolidWorksFixture)

    ''' <summary>
    ''' Shared across the class. PathOf gives per-fixture file paths for the documents these tests
    ''' save.
    ''' </summary>
    Private ReadOnly _sw As SolidWorksFixture
    Private ReadOnly _app As SolidApplication

    Public Sub New(fixture As SolidWorksFixture)
        _sw = fixture
        _app = fixture.Application
    End Sub

    <Fact>
    Public Sub CustomPropertiesAreReadBackAsTheyWereWritten()
        Using part = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocPART, _sw.PathOf("properties.sldprt")), SolidPart)
            ' This leaves three configuration names to check later: "" for the general properties,
            ' "Default" and "Long".
            part.AddConfiguration("Long", "", True)
            ' Wraps the document's general custom property manager; the empty name selects no
            ' single configuration.
            Dim record As New DocumentRecord(part, New SolidPropertyManager(part.Model.Extension.CustomPropertyManager("")))
            record.SetInt32("Count", 3)
            record.SetInt64("Big", 5000000000L)
            record.SetDouble("Width", 0.5)
            record.SetBoolean("Painted", True)
            record.SetDateTime("Made", New Date(2026, 12, 15))
            record.Item("Name") = "Side"
            record.Save()

            ' Item is expected to return typed values (Int32, Double, Boolean, Date, String). Of
            ' Object compares them boxed.
            Assert.Equal(Of Object)({3, 0.5, True, New Date(2026, 12, 15), "Side"},
                                    {"Count", "Width", "Painted", "Made", "Name"}.Select(Function(n) record.Item(n)))
            ' Asking for a name that was never set yields Nothing, not an exception.
            Assert.Null(record.GetValue("Missing"))
            ' 5000000000 is greater than Int32.MaxValue (2147483647), so this value is read
            ' through GetInt64.
            Assert.Equal(5000000000L, record.GetInt64("Big"))
            Assert.True(ModelDoc2Extensions.SetPropertyForAllConfigs(part.Model, "Material", "Oak"))
            ' Setting the property for all configurations makes it readable from the general
            ' manager and from each configuration's manager.
            Assert.Equal({"Oak", "Oak", "Oak"}, {"", "Default", "Long"}.Select(Function(c) CustomPropertyManagerExtensions.GetProperty(part.Model.Extension.CustomPropertyManager(c), "Material")))
            ' The property name appears in the saved file, which shows Save wrote the properties
            ' to disk.
            Assert.Contains("Count", File.ReadAllText(_sw.PathOf("properties.sldprt")))
            _app.CloseDocument(part.Model)
        End Using
    End Sub

    <Fact>
    Public Sub ConfigurationsAreAddedActivatedAndEnumerated()
        Using assembly = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocASSEMBLY), SolidAssembly)
            ' The new configuration is expected to be the active one right after it is added.
            assembly.AddConfiguration("Open", "", False)
            Assert.Equal("Open", assembly.GetConfigurationName())
            Assert.True(assembly.ActivateConfiguration("Default"))
            Assert.True(assembly.HasConfiguration("Open"))
            Assert.True(assembly.AddDisplayState("Exploded"))
            Assert.True(assembly.ActivateDisplayState("Exploded"))
            Assert.Equal("Exploded", assembly.GetDisplayStates()(0))

            Dim visited As New List(Of String)
            ' The enumerator activates each configuration in turn, which is why
            ' GetConfigurationName changes inside the loop. Afterwards "Default" is active again.
            Using configurations As New SolidConfigEnumerator2(assembly, True, True)
                While configurations.MoveNext()
                    visited.Add(assembly.GetConfigurationName())
                End While
            End Using
            Assert.Equal({"Default", "Open"}, visited)
            Assert.Equal("Default", assembly.GetConfigurationName())
            _app.CloseDocument(assembly.Model)
        End Using
    End Sub

    <Fact>
    Public Sub ObjectsAreSelectedWithMarksAndReadBack()
        Using part = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocPART), SolidPart)
            Dim selection As New SolidSelection(part)
            Dim front = part.GetPlane(StandardPlane.Front)
            Dim top = part.GetPlane(StandardPlane.Top)
            part.Model.SketchManager.Insert3DSketch(True)
            Dim point = part.Model.SketchManager.CreatePoint(0.1, 0.2, 0.3)

            ' front gets mark 1, and the False argument starts a new selection. top and point are
            ' appended with mark 2.
            Assert.True(selection.SelectObject(front, False, 1))
            Assert.True(selection.SelectObject(top, True, 2))
            Assert.True(selection.SelectObject(point, True, 2))
            ' Three objects in total, two of them with mark 2.
            Assert.Equal({3, 2}, {selection.GetSelectionCount(), selection.GetSelectionCount(2)})
            ' Indices are zero-based within a mark: among the mark-2 objects, top is 0 and point
            ' is 1.
            Assert.Same(point, selection.GetSelection(1, 2))
            ' Overall indices are 0 for front, 1 for top and 2 for point, so index 1 has mark 2.
            Assert.Equal(2, selection.GetSelectionMark(1))
            Assert.Equal(swSelectType_e.swSelDATUMPLANES, selection.GetSelectionType(0))
            Assert.Equal({point}, selection.GetSelectionList(swSelectType_e.swSelSKETCHPOINTS))
            ' Sets the pick point of selection 2, the sketch point. Its Y of 2.0 then reads back.
            selection.SetSelectionPoint(2, New SolidPoint({1.0, 2.0, 3.0}))
            Assert.Equal(2.0, selection.GetSelectionPoint(2, False).Y)
            ' The shared helper is expected to return front, the first object selected.
            Assert.Same(front, SolidSelection.GetSelectedObject(part.Model))
            selection.ClearSelection()
            Assert.Empty(selection.GetSelectionList())
            _app.CloseDocument(part.Model)
        End Using
    End Sub

    <Fact>
    Public Sub AProgressBarRunsAndPointsFollowTheirSketchPointsAndVertices()
        ' The bar's range is 0 to 10. 5 is accepted, and 11, outside the range, throws.
        Using progress As New SolidProgressBar(_app, "Importing", 0, 10)
            progress.SetStatus(5, "Half way")
            Assert.Throws(Of SolidWorksException)(Sub() progress.SetStatus(11))
        End Using

        Using part = CType(_app.OpenDocument(Path.Combine(Path.GetDirectoryName(ImporterFilesTest.SamplePath), "Articles", "40100720.sldprt"), True), SolidPart)
            Assert.Equal(ModifyRequirements.None, part.GetBlockedRequirements())
            Dim body = CType(CType(part.Part.GetBodies2(swBodyType_e.swSolidBody, True), Object())(0), Body2)
            Dim edge = CType(CType(body.GetEdges(), Object())(0), Edge)
            ' The first edge ends at (0.56, 0, 0). A vertex point is read-only, so setting X
            ' throws NotSupportedException.
            Using corner As New SolidVertexPoint(CType(edge.GetEndVertex(), Vertex))
                Assert.Equal({0.56, 0, 0}, {corner.X, corner.Y, corner.Z})
                Assert.Throws(Of NotSupportedException)(Sub() corner.X = 1)
            End Using

            part.Model.SketchManager.Insert3DSketch(True)
            Using point As New SolidSketchPoint(part.Model.SketchManager.CreatePoint(0.1, 0.2, 0.3))
                ' Setting Y through the wrapper changes the underlying sketch point, as the next
                ' line reads back.
                point.Y = 0.5
                Assert.Equal(0.5, point.SketchPoint.Y)
            End Using
            _app.CloseDocument(part.Model)
        End Using
    End Sub

    <Fact>
    Public Sub PartsAreMirroredAndTheirBodiesMoved()
        Dim article = Path.Combine(Path.GetDirectoryName(ImporterFilesTest.SamplePath), "Articles", "40100720.sldprt")
        Using original = CType(_app.OpenDocument(article, False), SolidPart)
            ' The mirrored part becomes the active model, and its mirror feature is named
            ' "Mirror-" followed by the source file name.
            Using mirrored = _app.CreateMirroredPart(original, original.GetPlane(StandardPlane.Right))
                Assert.Same(mirrored.Model, _app.GetModel())
                Assert.Equal("MirrorStock", CType(mirrored.GetFeatureByName("Mirror-40100720.sldprt"), Feature).GetTypeName2())
                _app.CloseDocument(mirrored.Model)
            End Using

            ' The 16 values hold the 3 by 3 rotation (here identity), the translation (0.1, 0, 0),
            ' the scale 1 and three trailing zeros.
            Dim shift = CType(_app.SldWorks.GetMathUtility(), MathUtility).CreateTransform(New Double() {1, 0, 0, 0, 1, 0, 0, 0, 1, 0.1, 0, 0, 1, 0, 0, 0})
            Assert.Equal("Body-Move/Copy1", original.TransformBodies(CType(shift, MathTransform)).Name)
            original.Save(_sw.PathOf("moved.sldprt"), True)
            ' The saved line records the move's translation as -0.1 along x.
            Assert.Contains("Feature: Body-Move/Copy1|MoveCopyBody|bodies=Boss-Extrude1;translation=-0.1,0,0;rotationPoint=0,0,0;angles=0,0,0", File.ReadAllLines(_sw.PathOf("moved.sldprt")))
            _app.CloseDocument(original.Model)
        End Using
    End Sub

    <Fact>
    Public Sub TheDirectoryEnumeratorYieldsTheDocumentsOfAFolderTree()
        Dim folder = _sw.PathOf("tree")
        ' The tree holds a part at the top, an assembly in a subfolder and a text file. Only the
        ' two documents are expected.
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        Dim articles = Path.Combine(Path.GetDirectoryName(ImporterFilesTest.SamplePath), "Articles")
        File.Copy(Path.Combine(articles, "40100720.sldprt"), Path.Combine(folder, "side.sldprt"))
        File.Copy(Path.Combine(articles, "40300000.sldasm"), Path.Combine(folder, "sub", "unit.sldasm"))
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "")
        Dim found As New List(Of String)
        Using documents As New SolidDirectoryEnumerator(_app, folder, True)
            While documents.MoveNext()
                found.Add(Path.GetFileName(documents.Current.Path))
            End While
        End Using
        ' The names are sorted before the comparison, because the test does not assert the order
        ' of enumeration.
        Assert.Equal({"side.sldprt", "unit.sldasm"}, found.OrderBy(Function(name) name))
    End Sub

    <Fact>
    Public Sub DocumentsReloadFromTheirFileAndTheApplicationRestartsAsItWas()
        Using part = _app.CreateNewDocument(swDocumentTypes_e.swDocPART, _sw.PathOf("reload.sldprt"))
            ' The property is set without saving, so reloading from the file is expected to drop
            ' it.
            CustomPropertyManagerExtensions.SetProperty(part.Model.Extension.CustomPropertyManager(""), "Unsaved", "yes")
            Assert.Equal(swComponentReloadError_e.swReloadOkay, part.Reload())
            Assert.Null(CustomPropertyManagerExtensions.GetProperty(part.Model.Extension.CustomPropertyManager(""), "Unsaved"))
            _app.CloseDocument(part.Model)
        End Using

        ' Builds a second application instance of its own, separate from the fixture's.
        Using restarting As New SolidApplication(True, True)
            restarting.SldWorks.FrameState = 2
            Dim before = restarting.SldWorks
            restarting.Restart()
            Assert.NotSame(before, restarting.SldWorks)
            ' After Restart a new application object exists, yet it keeps FrameState 2 and is
            ' visible.
            Assert.Equal({2, 1}, {restarting.SldWorks.FrameState, If(restarting.SldWorks.Visible, 1, 0)})
            restarting.Close()
        End Using
        ' The fixture's SolidWorks is the running one again.
        Global.ComRuntime.ComRuntime.RegisterActiveObject("SldWorks.Application", _app.SldWorks)
    End Sub

    <Fact>
    Public Sub ThirdPartyStorageIsWrittenSavedWithTheDocumentAndReadBack()
        Dim partPath As String = _sw.PathOf("storage.sldprt")
        Using part = _app.CreateNewDocument(swDocumentTypes_e.swDocPART, partPath)
            ' With False, nothing exists yet, so Nothing comes back.
            Assert.Null(part.Get3rdPartyStorage("Cabinet", False))
            ' True creates the storage. Using closes the stream before part.Save runs.
            Using stream = part.Get3rdPartyStorage("Cabinet", True)
                Dim data = Text.Encoding.UTF8.GetBytes("cabinet 4711")
                stream.Write(data, 0, data.Length)
            End Using
            part.Save()
            _app.CloseDocument(part.Model)
        End Using
        ' Reopening the document and reading the storage returns the text written before the save.
        Using reopened = _app.OpenDocument(partPath), reader As New StreamReader(reopened.Get3rdPartyStorage("Cabinet", False))
            Assert.Equal("cabinet 4711", reader.ReadToEnd())
            _app.CloseDocument(reopened.Model)
        End Using
    End Sub

    <Fact>
    Public Sub PersistentReferencesResolveBackToTheirObject()
        Using part = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocPART), SolidPart)
            Dim top = part.GetPlane(StandardPlane.Top)
            Dim reference = PersistentReference.Create(part, top)
            Dim state As swPersistReferencedObjectStates_e

            ' Resolve also reports the state through its ByRef argument, and the test expects Ok.
            Assert.Same(top, reference.Resolve(part, state))
            Assert.Equal(swPersistReferencedObjectStates_e.swPersistReferencedObject_Ok, state)
            ' A reference recreated from its string form resolves to the same plane.
            Assert.Same(top, PersistentReference.Create(reference.ToString()).Resolve(part))
            ' References to two different planes must not compare equal.
            Assert.NotEqual(reference, PersistentReference.Create(part, part.GetPlane(StandardPlane.Front)))
            Assert.Same(top, New SolidPersistentReference(Of Feature)(part, top).GetReferenceObject(part.Model, state))
            _app.CloseDocument(part.Model)
        End Using
    End Sub

    <Fact>
    Public Sub DrawingSheetsAndViewsAreWalkedAndTableAnchorsPutBack()
        ' The drawing file is written as text lines: a header, the type and two sheets given as
        ' "name|0".
        File.WriteAllLines(_sw.PathOf("sheets.slddrw"), {"SolidWorks stand-in document", "Type: swDocDRAWING", "Sheet: Front|0", "Sheet: Back|0"})
        Using drawing = CType(_app.OpenDocument(_sw.PathOf("sheets.slddrw")), SolidDrawing)
            Dim visited As New List(Of String)
            Using sheets As New SolidSheetEnumerator(drawing, True)
                While sheets.MoveNext()
                    ' SheetNumber counts from 1. Each MoveNext makes the next sheet the active
                    ' one.
                    visited.Add(sheets.SheetNumber & " " & drawing.GetActiveSheetName())
                End While
            End Using
            Assert.Equal({"1 Front", "2 Back"}, visited)
            ' After the enumerator is disposed, the first sheet is active again.
            Assert.Equal(1, drawing.GetActiveSheetNumber())
            Using views As New SolidViewEnumerator(drawing, True)
                Assert.True(views.MoveNext())
                Assert.Equal("Front", views.Current.Name)
            End Using

            Dim sheet = CType(drawing.Drawing.GetCurrentSheet(), Sheet)
            ' Records the current anchor positions so that Apply can put them back after the
            ' change below.
            Dim anchors = TableAnchors.Create(sheet)
            sheet.TableAnchor(swTableAnnotationType_e.swTableAnnotation_General).Position = New Double() {0.1, 0.2, 0}
            anchors.Apply(sheet)
            ' Apply restores the anchor to the position recorded before it was moved.
            Assert.Equal(New Double() {0, 0, 0}, sheet.TableAnchor(swTableAnnotationType_e.swTableAnnotation_General).Position)
            _app.CloseDocument(drawing.Model)
        End Using

        ' The managed API opens the same file, and Reload is expected to replace the Model object.
        Dim managed = SWApplication.Instance.Open(_sw.PathOf("sheets.slddrw"), False)
        Dim before = managed.Model
        Assert.True(managed.Reload(False, True))
        Assert.NotSame(before, managed.Model)
        managed.Close()
    End Sub

    <Fact>
    Public Sub SketchBlocksAreInsertedFromAFileAndTheirDefinitionReused()
        Dim blockPath As String = _sw.PathOf("hinge.sldblk")
        File.WriteAllText(blockPath, "block")
        Dim drawingPath As String = _sw.PathOf("blocks.slddrw")
        Dim at = CType(CType(_app.SldWorks.GetMathUtility(), MathUtility).CreatePoint(New Double() {0.1, 0.1, 0}), MathPoint)
        Using drawing = _app.CreateNewDocument(swDocumentTypes_e.swDocDRAWING, drawingPath), blocks As New BlockManager(drawing)
            ' Instances are numbered per definition, "-1" then "-2", and both share one
            ' definition.
            Assert.Equal({"hinge-1", "hinge-2"}, {blocks.InsertBlock(blockPath, at).Name, blocks.InsertBlock(blockPath, at, 2).Name})
            Assert.Single(blocks.Definitions)
            ' A missing block file is expected to throw FileNotFoundException.
            Assert.Throws(Of FileNotFoundException)(Function() blocks.InsertBlock(_sw.PathOf("missing.sldblk"), at))
            drawing.Save()
            _app.CloseDocument(drawing.Model)
        End Using
        Using reopened = _app.OpenDocument(drawingPath), blocks As New BlockManager(reopened)
            Assert.Equal(blockPath, blocks.GetDefinitionFor(blockPath).FileName)
            ' After reopening, the numbering continues at "-3" from the instances saved in the
            ' drawing.
            Assert.Equal("hinge-3", blocks.InsertBlock(blockPath, at).Name)
            _app.CloseDocument(reopened.Model)
        End Using
    End Sub

    <Fact>
    Public Sub ApplicationAndFileEventsReachTheirListeners()
        Dim app As ISWApplication = SWApplication.Instance
        Dim seen As New List(Of String)
        ' The handler subscribes to these three notifications only.
        Dim events As New SWAppEventHandler(app, swAppNotify_e.swAppFileNewNotify2, swAppNotify_e.swAppFileOpenPreNotify, swAppNotify_e.swAppFileOpenPostNotify)
        AddHandler events.NewDocumentOpened, Sub(sender, e) seen.Add("new " & e.DocumentType.ToString())
        AddHandler events.DocumentOpening, Sub(sender, e) seen.Add("opening " & Path.GetFileName(e.Path))
        AddHandler events.DocumentOpened, Sub(sender, e) seen.Add("opened " & Path.GetFileName(e.Path))
        Dim loads As New SWLoadListener(app)
        AddHandler loads.DocumentLoaded, Sub(sender, e) seen.Add("loaded " & e.Title)
        Dim opens As New SWOpenAdapter(app)
        AddHandler opens.DocumentOpened, Sub(sender, e) seen.Add("adapter " & Path.GetFileName(e.Path))

        Using assembly = _app.CreateNewDocument(swDocumentTypes_e.swDocASSEMBLY, _sw.PathOf("first.sldasm"))
            ' The FileSaving handler swaps in another name, so "requested.sldasm" is never
            ' written.
            AddHandler assembly.FileSaving, Sub(sender, e) e.SetFileName(_sw.PathOf("chosen.sldasm"))
            assembly.Save(_sw.PathOf("requested.sldasm"))
            _app.CloseDocument(assembly.Model)
        End Using
        ' Opening the saved file raises the opening, loaded, opened and adapter events in the
        ' order the assertion below expects.
        _app.OpenDocument(_sw.PathOf("chosen.sldasm")).Dispose()

        Assert.False(File.Exists(_sw.PathOf("requested.sldasm")))
        Assert.Equal({"new swDocASSEMBLY", "opening chosen.sldasm", "loaded chosen.sldasm", "opened chosen.sldasm", "adapter chosen.sldasm"}, seen)
        _app.CloseDocument(_sw.PathOf("chosen.sldasm"))
    End Sub

    <Fact>
    Public Sub DocumentEventsReachWeakListenersThatStayCollectable()
        Dim partPath As String = _sw.PathOf("events.sldprt")
        ' Creates and closes the part so that the file exists for app.Open below.
        _app.CreateNewDocument(swDocumentTypes_e.swDocPART, partPath).Dispose()
        _app.CloseDocument(partPath)
        Dim app As ISWApplication = SWApplication.Instance
        Dim listener As New EventRecorder()
        ' Each weak event manager records its own type name once, in the order opened, modified,
        ' saving, disposed.
        DocumentOpenedEventManager.AddListener(app, listener)
        Dim document = app.Open(partPath, False)
        DocumentModifiedEventManager.AddListener(document, listener)
        DocumentSavingEventManager.AddListener(document, listener)
        DocumentDisposedEventManager.AddListener(document, listener)

        ' Changing a custom property is what raises the modified event.
        CustomPropertyManagerExtensions.SetProperty(document.Model.Extension.CustomPropertyManager(""), "Colour", "Oak")
        document.Save(partPath, False)
        document.Close()
        ' Removing the listener keeps the later open at the end of the test from reaching it.
        DocumentOpenedEventManager.RemoveListener(app, listener)

        Assert.Equal({"DocumentOpenedEventManager", "DocumentModifiedEventManager", "DocumentSavingEventManager", "DocumentDisposedEventManager"}, listener.Received)
        ' ListenBriefly drops its only strong reference. After the collection the listener must be
        ' dead, showing the manager does not keep it alive.
        Dim forgotten = ListenBriefly(app)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Assert.False(forgotten.IsAlive)
        ' The opened event is raised again after the registered listener has been collected, and
        ' the test expects no failure.
        app.Open(partPath, False).Close()
    End Sub

    ''' <summary>
    ''' NoInlining keeps the listener local inside this method's own frame, so the caller cannot
    ''' extend its lifetime and the collection can reclaim it.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function ListenBriefly(app As ISWApplication) As WeakReference
        Dim listener As New EventRecorder()
        DocumentOpenedEventManager.AddListener(app, listener)
        Return New WeakReference(listener)
    End Function

    Private NotInheritable Class EventRecorder
        Implements System.Windows.IWeakEventListener

        Public ReadOnly Received As New List(Of String)

        ''' <summary>
        ''' Returning True tells the weak event manager that the event was handled.
        ''' </summary>
        Public Function ReceiveWeakEvent(managerType As Type, sender As Object, e As EventArgs) As Boolean Implements System.Windows.IWeakEventListener.ReceiveWeakEvent
            Received.Add(managerType.Name)
            Return True
        End Function
    End Class
End Class
