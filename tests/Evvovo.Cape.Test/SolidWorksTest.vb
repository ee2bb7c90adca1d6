Imports System.IO
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Managed
Imports Evvovo.Cape.SolidWorks.Util
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

''' <summary>
''' A SolidWorks (the stand-in) with default templates in a folder of its own.
''' </summary>
Public NotInheritable Class SolidWorksFixture
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" format has no dashes, so each fixture instance gets a fresh folder of its
    ''' own and never picks up files from an earlier run.
    ''' </summary>
    Public ReadOnly Directory As String = Path.Combine(Path.GetTempPath(), "cape-sw-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Application As SolidApplication

    Public Sub New()
        System.IO.Directory.CreateDirectory(Directory)
        ' Through IClassFixture, xUnit builds this fixture once for the test class, so every test
        ' shares this one application and any document a test leaves open stays open for the tests
        ' that follow.
        Application = New SolidApplication(False, True)
        ' Empty files are enough here: each is written and then registered as the default part,
        ' assembly or drawing template, so the tests can create documents by type alone.
        For Each template In {("Part.prtdot", swUserPreferenceStringValue_e.swDefaultTemplatePart),
                              ("Assembly.asmdot", swUserPreferenceStringValue_e.swDefaultTemplateAssembly),
                              ("Drawing.drwdot", swUserPreferenceStringValue_e.swDefaultTemplateDrawing)}
            File.WriteAllText(PathOf(template.Item1), "")
            Application.SetPreference(template.Item2, PathOf(template.Item1))
        Next
    End Sub

    Public Function PathOf(fileName As String) As String
        Return Path.Combine(Directory, fileName)
    End Function

    ''' <summary>
    ''' The application is closed first, and only then is the folder deleted recursively, together
    ''' with the templates and every document the tests saved into it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Application.Close()
        System.IO.Directory.Delete(Directory, True)
    End Sub
End Class

''' <summary>
''' The "Runtime" collection makes xUnit create RuntimeFixture before this class's fixture builds
''' the application. Tests in one collection also run one after another, which the shared
''' application needs.
''' </summary>
<Collection("Runtime")>
Public Class SolidWorksTest
    Implements IClassFixture(Of SolidWorksFixture)

    Private ReadOnly _sw As SolidWorksFixture
    Private ReadOnly _app As SolidApplication

    Public Sub New(fixture As SolidWorksFixture)
        _sw = fixture
        _app = fixture.Application
    End Sub

    <Fact>
    Public Sub ApplicationStartsAttachesAndShowsItsWindow()
        ' The attached wrapper must hold the very same SldWorks object as _app, and disposing it
        ' at the end of the Using block leaves _app usable for the asserts below.
        Using attached = SolidApplication.GetActiveApplication()
            Assert.Same(_app.SldWorks, attached.SldWorks)
        End Using
        Assert.Same(_app.SldWorks, SWApplication.Instance.Swx)
        Assert.NotEqual(IntPtr.Zero, _app.Handle)
        ' Only the width is set. The expected height of 768 and the (0,0) location are not set
        ' here, so they are whatever the frame already has.
        _app.SldWorks.FrameWidth = 800
        Assert.Equal(New Size(800, 768), _app.Size)
        Assert.Equal(New Point(0, 0), _app.Location)
        Assert.Equal("en-GB", _app.GetCulture().Name)
        Dim shown As String = Nothing
        ' MessageBox blocks until the box is closed, so a WinForms timer checks every 100 ms for
        ' an open form whose type name contains "MessageBox". It records that form's caption,
        ' closes it and stops itself, which lets the call return.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                        shown = form.Text
                                        form.Close()
                                        closer.Stop()
                                    Next
                                End Sub
        closer.Start()
        _app.MessageBox("Hello")
        Assert.Equal("SolidWorks", shown)

        ' CreateInstance starts a separate application. Once it is closed, GetActiveApplication
        ' returns Nothing and the wrapper reports itself disposed.
        Dim other = SolidApplication.CreateInstance()
        Assert.IsType(Of SldWorksClass)(other.SldWorks)
        other.Close()
        Assert.Null(SolidApplication.GetActiveApplication())
        Assert.True(other.IsDiposed)
    End Sub

    <Fact>
    Public Sub DocumentsAreCreatedSavedOpenedAndClosed()
        Dim partPath As String = _sw.PathOf("created.sldprt")
        Using part = _app.CreateNewDocument(swDocumentTypes_e.swDocPART, partPath)
            Assert.IsType(Of SolidPart)(part)
            Assert.Equal(partPath, part.Path)
            Assert.Equal("created.sldprt", part.Title)
            ' The asserts show the difference between the two saves: Save to copy.sldprt with True
            ' leaves Path unchanged, while SecureSaveAsDocument with False moves the document, so
            ' Path becomes moved.sldprt.
            part.Save(_sw.PathOf("copy.sldprt"), True)
            Assert.Equal(partPath, part.Path)
            _app.SecureSaveAsDocument(part, _sw.PathOf("moved.sldprt"), False)
            Assert.Equal(_sw.PathOf("moved.sldprt"), part.Path)
            part.Save()
        End Using
        Assert.True(File.Exists(_sw.PathOf("copy.sldprt")))
        ' The overload that takes a template path throws FileNotFoundException when that template
        ' does not exist.
        Assert.Throws(Of FileNotFoundException)(Function() _app.CreateNewDocument(_sw.PathOf("missing.prtdot")))

        _app.CloseDocument("moved.sldprt")
        _app.CloseDocument(partPath)
        ' Opening with True makes the document read-only, and Save then throws SolidWorksException
        ' instead of writing.
        Using opened = _app.OpenDocument(_sw.PathOf("copy.sldprt"), True)
            Assert.True(opened.ReadOnly)
            Assert.Throws(Of SolidWorksException)(Sub() opened.Save())
            _app.SetActiveDocument(opened)
            Assert.Same(opened.Model, _app.GetModel())
            Assert.Contains(_app.GetAllDocuments(), Function(d) d.Model Is opened.Model)
            Assert.Same(opened.Model, _app.GetDocumentByTitle("copy.sldprt").Model)
            _app.CloseDocument(opened)
        End Using
        Assert.Null(_app.GetModel(_sw.PathOf("copy.sldprt")))

        File.WriteAllText(_sw.PathOf("not-a-document.txt"), "x")
        ' The handler marks the failure as handled. OpenDocument then returns Nothing for the text
        ' file, and the event arguments carry swInvalidFileTypeError.
        Dim failed As OpenFailedEventArgs = Nothing
        AddHandler _app.OpenFailed, Sub(sender, e)
                                        failed = e
                                        e.Handled = True
                                    End Sub
        Assert.Null(_app.OpenDocument(_sw.PathOf("not-a-document.txt")))
        Assert.Equal(swFileLoadError_e.swInvalidFileTypeError, failed.Error)
    End Sub

    <Fact>
    Public Sub ManagedDocumentsFollowTheirModels()
        Dim partPath As String = _sw.PathOf("managed.sldprt")
        ' The part is created and disposed at once only so that a file exists on disk for the
        ' managed Open below.
        _app.CreateNewDocument(swDocumentTypes_e.swDocPART, partPath).Dispose()
        Dim app As ISWApplication = SWApplication.Instance
        ' Open, GetDocument and ActiveDocument all return the same object, so there is one managed
        ' wrapper for each model.
        Dim document = app.Open(partPath, False)
        Assert.IsType(Of SWPart)(document)
        Assert.Same(document, app.GetDocument(partPath))
        Assert.Same(document, app.ActiveDocument)

        ' The Saving handler replaces the requested name with a bare file name. The file lands as
        ' redirected.sldprt in the requested folder, and requested.sldprt is never written.
        AddHandler document.Saving, Sub(sender, e) e.SetFileName("redirected.sldprt")
        document.Save(_sw.PathOf("requested.sldprt"), True)
        Assert.True(File.Exists(_sw.PathOf("redirected.sldprt")))
        Assert.False(File.Exists(_sw.PathOf("requested.sldprt")))

        Dim disposed As Boolean
        AddHandler document.Disposed, Sub(sender, e) disposed = True
        ' Close raises Disposed and removes the document from the application, so GetDocument
        ' returns Nothing afterwards.
        document.Close()
        Assert.True(disposed)
        Assert.Null(app.GetDocument(partPath))
        Assert.Throws(Of FileNotFoundException)(Function() app.Open(_sw.PathOf("none.sldprt"), True))
    End Sub

    <Fact>
    Public Sub TogglesPreferencesAndTheFeatureTree()
        ' Part documents are hidden before one is created and shown again afterwards, yet
        ' GetAllDocuments(True) still leaves the hidden one out.
        _app.ToggleOpenDocumentsVisible(False, swDocumentTypes_e.swDocPART)
        Dim hidden = _app.CreateNewDocument(swDocumentTypes_e.swDocPART)
        _app.ToggleOpenDocumentsVisible(True)
        Assert.DoesNotContain(_app.GetAllDocuments(True), Function(d) d.Model Is hidden.Model)
        _app.CloseDocument(hidden)
        Using part = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocPART), SolidPart)
            ' Turning sketch updates off shows up as SketchManager.AddToDB being True.
            part.ToggleGraphicsUpdate(False)
            Assert.False(part.IsGraphicsUpdateEnabled())
            part.ToggleSketchUpdate(False)
            Assert.True(part.Model.SketchManager.AddToDB)
            ' Preferences are addressed by enum values cast from plain numbers. Reading a
            ' string-list preference from the document throws NotSupportedException, while at
            ' application level the array round-trips.
            part.SetPreference(CType(7, swUserPreferenceToggle_e), True)
            Assert.True(part.GetPreference(CType(7, swUserPreferenceToggle_e)))
            Assert.Throws(Of NotSupportedException)(Function() part.GetPreference(CType(1, swUserPreferenceStringListValue_e)))
            _app.SetPreference(CType(3, swUserPreferenceStringListValue_e), {"a", "b"})
            Assert.Equal({"a", "b"}, _app.GetPreference(CType(3, swUserPreferenceStringListValue_e)))

            Assert.Equal("Top Plane", part.GetPlane(StandardPlane.Top).Name)
            Assert.Equal("Right Plane", CType(part.GetFeatureByName("Right Plane"), Feature).Name)
            Dim planes As New List(Of String)
            ' Filtering on "RefPlane" yields only reference planes, in feature-tree order: Front,
            ' Top, then Right.
            Using enumerator As New FilteredFeatureEnumerator(part, "RefPlane")
                While enumerator.MoveNext()
                    planes.Add(enumerator.Current.Name)
                End While
            End Using
            Assert.Equal({"Front Plane", "Top Plane", "Right Plane"}, planes)
            _app.CloseDocument(part.Model)
        End Using
    End Sub

    <Fact>
    Public Sub MathIsComputedByTheMathUtility()
        Dim mathUtil As MathUtility = CType(_app.SldWorks.GetMathUtility(), MathUtility)
        ' With AngleZ = -90 the point (1,0,0) ends up at (0,1,0). The values are rounded to 9
        ' places because a 90° cosine in floating point is not exactly zero.
        Dim rotation As New TestRotation With {.AngleZ = -90}
        Dim transform As MathTransform = CType(SolidMath.ToTransform(mathUtil, rotation), MathTransform)
        Dim moved = CType(CType(mathUtil.CreatePoint({1.0, 0.0, 0.0}), MathPoint).MultiplyTransform(transform), MathPoint)
        Dim values = CType(moved.ArrayData, Double())
        Assert.Equal({0.0, 1.0, 0.0}, values.Select(Function(v) Math.Round(v, 9)))

        Dim combined = CType(transform.Multiply(SolidMath.CreateTranslateTransform(mathUtil, 0, 0, 2)), MathTransform)
        ' Multiplying the inverse by the combined rotation and translation must give the identity,
        ' compared here against CreateStandardTransform's array.
        Dim back = CType(CType(combined.Inverse(), MathTransform).Multiply(combined), MathTransform)
        Assert.Equal(CType(SolidMath.CreateStandardTransform(mathUtil).ArrayData, Double()), CType(back.ArrayData, Double()).Select(Function(v) Math.Round(v, 9)))
        ' A difference of 1e-9 in one component still counts as equal, but a difference of 0.1
        ' does not.
        Assert.True(SolidMath.VectorEquals(CType(mathUtil.CreateVector({1.0, 2.0, 3.0}), MathVector), CType(mathUtil.CreateVector({1.0, 2.0, 3.000000001}), MathVector)))
        Assert.False(SolidMath.VectorEquals(CType(mathUtil.CreateVector({1.0, 2.0, 3.0}), MathVector), CType(mathUtil.CreateVector({1.0, 2.0, 3.1}), MathVector)))

        ' The line from (0,0) to (2,2) and the line from (0,2) to (2,0) cross at (1,1).
        Dim crossing = SolidMath.GetVectorIntersection(0, 0, 2, 2, 0, 2, 2, 0)
        Assert.Equal({1.0, 1.0, 0.0}, crossing.ToArray())
        ' The line y = x and the line through (3,0) and (3,1) meet at (3,3), beyond the second
        ' pair's end, so the lines are treated as unbounded. The parallel lines y = x and y = x +
        ' 1 give Nothing.
        Assert.Equal({3.0, 3.0, 0.0}, SolidMath.GetVectorIntersection(0, 0, 2, 2, 3, 0, 3, 1).ToArray())
        Assert.Null(SolidMath.GetVectorIntersection(0, 0, 1, 1, 0, 1, 1, 2))
    End Sub

    ''' <summary>
    ''' Minimal IRotation: only AngleZ is set, and the other two angles stay 0.
    ''' </summary>
    Private Class TestRotation
        Implements IRotation
        Public Property AngleX As Double Implements IRotation.AngleX
        Public Property AngleY As Double Implements IRotation.AngleY
        Public Property AngleZ As Double Implements IRotation.AngleZ
    End Class

    <Fact>
    Public Sub ComponentsAreInsertedAndSavedWithTheirTransforms()
        Dim partPath As String = _sw.PathOf("component.sldprt")
        _app.CreateNewDocument(swDocumentTypes_e.swDocPART, partPath).Dispose()
        Dim assemblyPath As String = _sw.PathOf("top.sldasm")
        Using assembly = CType(_app.CreateNewDocument(swDocumentTypes_e.swDocASSEMBLY), SolidAssembly)
            ' A 16-value array whose 0.5 translation sits at index 9. The second insert passes
            ' Nothing and is saved with all-zero translation.
            Dim moved As Double() = {1, 0, 0, 0, 1, 0, 0, 0, 1, 0.5, 0, 0, 1, 0, 0, 0}
            Dim components = assembly.InsertComponents({New InsertComponentInfo(partPath, moved, Nothing), New InsertComponentInfo(partPath, Nothing, Nothing)})
            Assert.Equal(2, components.Length)
            assembly.Save(assemblyPath)
            ' The part is inserted twice but listed only once as a dependency.
            Assert.Equal({partPath}, assembly.GetDependencies(True).Cast(Of String)())
            Assert.Throws(Of SolidWorksException)(Function() assembly.InsertComponents({New InsertComponentInfo(_sw.PathOf("missing.sldprt"), Nothing, Nothing)}))
        End Using
        ' The file is read after the Using block has disposed the assembly. Each component is
        ' saved as its path, "|", and its 16 comma-separated transform values.
        Dim saved As String() = File.ReadAllLines(assemblyPath)
        Assert.Contains("Component: " & partPath & "|1,0,0,0,1,0,0,0,1,0.5,0,0,1,0,0,0", saved)
        Assert.Contains("Component: " & partPath & "|1,0,0,0,1,0,0,0,1,0,0,0,1,0,0,0", saved)
        Assert.Equal({partPath}, _app.GetDependencies(assemblyPath, False).Cast(Of String)())
    End Sub
End Class
