Imports System.IO
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Listener
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports SolidWorks.Interop.sldworks

''' <summary>
''' Reading, validating, building, writing and realizing BXF files with the importer's own classes.
''' </summary>
<Collection("Runtime")>
Public Class ImporterFilesTest
    Implements IClassFixture(Of SolidWorksFixture)

    Private ReadOnly _sw As SolidWorksFixture
    Private ReadOnly _messages As New MessageRecorder()
    Private ReadOnly _context As BxfContext

    ''' <summary>
    ''' xUnit shares the fixture across the class. The context and recorder are created again for
    ''' every test, so messages never carry over between tests.
    ''' </summary>
    Public Sub New(fixture As SolidWorksFixture)
        _sw = fixture
        _context = New BxfContext(fixture.Application, fixture.Application, fixture.Directory, Nothing, False)
        _context.AddListener(_messages)
    End Sub

    Public Shared ReadOnly SamplePath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Sample.bxf")

    Private Function Read(fileName As String) As Bxf
        ' After OnStart, the held-back messages have reached the recorder, so the assertions on
        ' Logged see everything reading produced.
        Dim bxf = New BxfFileReader(_context).Read(fileName)
        ' Messages are held back until the import starts.
        _context.Listener.OnStart(_context.CreateImportContext(bxf, "Test"))
        Return bxf
    End Function

    Private Function WriteFile(xml As String) As String
        ' Random names keep files from different tests apart inside the shared fixture directory.
        Dim fileName = _sw.PathOf(Guid.NewGuid().ToString("N") & ".bxf")
        File.WriteAllText(fileName, xml)
        Return fileName
    End Function

    <Fact>
    Public Sub ReadsTheSampleWithItsLibraryAndScene()
        Dim bxf = Read(SamplePath)

        ' The unmodified sample produces no messages at any level.
        Assert.Empty(_messages.Logged)
        Assert.Equal("mm", bxf.Head.Unit.Name)
        Dim node = Assert.Single(bxf.Scene.Nodes)
        Assert.Equal("FU1", Assert.Single(node.FunctionUnitLinks).ReferenceId)
        Assert.Equal({"40100720", "40200560"}, bxf.Library.Components.Select(Function(c) c.ComponentNumber))
        Assert.IsType(Of Drilling)(bxf.Library.Machinings(0))
        Assert.Equal(560.0, Assert.IsType(Of Groove)(bxf.Library.Machinings(1)).Length)
        Dim grid = Assert.IsType(Of GridMachining)(Assert.Single(bxf.Library.MachiningGroups))
        ' RowCount is held as text, so it is compared with "3".
        Assert.Equal("3", grid.RowCount)
        Assert.Equal("DRILL", Assert.Single(grid.MachiningLinks).ReferenceId)
        Dim links = Assert.Single(bxf.Library.FunctionUnits).ComponentLinks
        ' The rotation stays as raw text, as read from the second link's first transformation.
        Assert.Equal("0 0 1 90", links(1).Transformations(0).Rotation)
    End Sub

    <Fact>
    Public Sub SchemaBreachesReachTheListenersWhileReadingGoesOnAndMalformedFilesThrow()
        ' Two edits that the test expects to breach the schema: a component id is changed to
        ' "SIDE", and an unknown colour attribute is added to a link.
        Dim xml = File.ReadAllText(SamplePath).
            Replace("<component id=""BACK""", "<component id=""SIDE""").
            Replace("referenceId=""FU1""", "referenceId=""FU1"" colour=""red""")
        Dim bxf = Read(WriteFile(xml))

        ' Reading continues despite the breaches: both components are kept and exactly two errors
        ' are logged.
        Assert.Equal(2, bxf.Library.Components.Count)
        Assert.Equal(2, _messages.Logged.Where(Function(m) m.Item1 = MessageLevel.Error).Count())
        ' Truncated XML is fatal rather than logged. ThrowsAny also accepts types derived from
        ' InvalidOperationException.
        Assert.ThrowsAny(Of InvalidOperationException)(Function() New BxfFileReader(_context).Read(WriteFile("<bxf xmlns=""http://www.evvovo.com/bxf2""><head>")))
    End Sub

    <Fact>
    Public Sub BuildsABxfInCodeThenWritesAndReadsItBack()
        Dim builder As New BxfBuilder(Unit.MM)
        Dim drilling = builder.AddToLibrary(New Drilling(4, 10))
        ' Adding an equal drilling returns the instance already stored, so it is kept once and no
        ' new id is used.
        Assert.Same(drilling, builder.AddToLibrary(New Drilling(4, 10)))
        Dim component As New Component() With {.ComponentNumber = "TOP-600"}
        ' CreateID uses up ID0002 for this link. That is why the drilling is ID0001, the component
        ' ID0003 and the function unit ID0004.
        component.MachiningLinks.Add(New MachiningLink(builder.CreateID(), drilling.Id, New Transformation(New Coordinates(50, 50, 0))))
        builder.AddToLibrary(component)
        Dim functionUnit As New FunctionUnit()
        builder.AddToLibrary(functionUnit)
        functionUnit.ComponentLinks.Add(New ComponentLink(component.Id))
        ' Puts the function unit into the scene. The translation (0, 0, 720) is written out as "0
        ' 0 720".
        builder.AddDisplayObject(builder, functionUnit, New Transformation(New Coordinates(0, 0, 720)))
        Dim fileName = _sw.PathOf("built.bxf")
        BxfApplication.SaveFile(builder.Value, fileName)

        Dim bxf = Read(fileName)

        Assert.Empty(_messages.Logged)
        Assert.Equal({"ID0001", "ID0003", "ID0004"}, {bxf.Library.Machinings(0).Id, bxf.Library.Components(0).Id, bxf.Library.FunctionUnits(0).Id})
        Assert.Equal("ID0001", bxf.Library.Components(0).MachiningLinks(0).ReferenceId)
        Dim link = Assert.Single(Assert.Single(bxf.Scene.Nodes).FunctionUnitLinks)
        Assert.Equal("ID0004", link.ReferenceId)
        Assert.Equal("0 0 720", link.Transformations(0).Translation)
    End Sub

    <Fact>
    Public Sub RealizesASavedSnippetForAVariant()
        Dim builder As New BxfSnippetBuilder(New Unit("cm"))
        ' Lengths are formulas that are resolved only when the snippet is realized, as in
        ' "=width-2".
        Dim groove = builder.AddToLibrary(New GrooveTemplate(0.4, 0.8, "=width-2", New Coordinates(0, 0, -1), New Coordinates(1, 0, 0)))
        Dim cut = builder.AddToLibrary(New CutTemplate("=width/2", "1 0 0"))
        Dim component As New Component()
        ' L1 and L2 belong to the variants "narrow" and "wide". L3 is a plain link with no
        ' variant.
        component.MachiningLinks.Add(New MachiningVariantLink("L1", groove.Id, "narrow"))
        component.MachiningLinks.Add(New MachiningVariantLink("L2", cut.Id, "wide"))
        component.MachiningLinks.Add(New MachiningLink("L3", cut.Id))
        builder.AddToLibrary(component)
        Dim fileName = _sw.PathOf("snippet.bxfsnp")
        BxfApplication.SaveFile(builder.Value, fileName)
        Dim snippet As Schema.Snippet
        Using stream = File.OpenRead(fileName)
            snippet = CType(BxfApplication.SnippetSerializer.Deserialize(stream), Schema.Snippet)
        End Using

        ' With width 60, "=width-2" gives 60 - 2 = 58 and "=width/2" gives 60 / 2 = 30. Realizing
        ' "narrow" keeps L1 and the variant-free L3 and drops L2.
        Dim bxf = snippet.Realize(New WidthResolver(60), "narrow")

        Assert.Equal("cm", bxf.Head.Unit.Name)
        Assert.Equal(58.0, Assert.IsType(Of Groove)(bxf.Library.Machinings(0)).Length)
        Assert.Equal(30.0, Assert.IsType(Of Cut)(bxf.Library.Machinings(1)).FinalSize)
        Assert.Equal({"L1", "L3"}, bxf.Library.Components(0).MachiningLinks.Select(Function(l) l.Id))
        ' The comma form "1,5" is rejected with FormatException, even with no resolver given.
        Assert.Throws(Of FormatException)(Function() SnippetUtils.ResolveFormula(Nothing, "1,5"))
    End Sub

    <Fact>
    Public Sub TranslatesUnitsAndJoinsTransformationsInOrder()
        Dim inches As New UnitTranslator(New Unit("in"), AngularUnitType.Degree)
        ' The SolidWorks API works in meters and radians, so 10 inches becomes 0.254 and 90
        ' degrees becomes pi/2. Both are checked to 9 decimal places.
        Assert.Equal(0.254, inches.TranslateToSwx(10.0), 9)
        Assert.Equal(Math.PI / 2, inches.TranslateAngleToSwx(90), 9)
        ' An unknown unit name is accepted when the Unit is constructed and fails only when
        ' converting.
        Assert.Throws(Of InvalidOperationException)(Function() New Unit("ell").ToMeter(1))

        Using ctx = _context.CreateImportContext(New Bxf(Unit.MM), "Test")
            ' The transforms apply in list order: rotating (0.1, 0, 0) m by 90 degrees about Z
            ' gives (0, 0.1, 0). Adding 100 mm = 0.1 m then gives (0.1, 0.1, 0). The reverse order
            ' would give (0, 0.2, 0).
            Dim transform = BxfMathUtils.JoinTransforms(ctx, Nothing, {
                New Transformation(New Rotation(New Coordinates(0, 0, 1), 90)),
                New Transformation(New Coordinates(100, 0, 0))})
            Dim moved = CType(ctx.BxfContext.Math.CreatePoint({0.1, 0.0, 0.0}), MathPoint).MultiplyTransform(transform)
            Dim point = CType(moved.ArrayData, Double())
            Assert.Equal(0.1, point(0), 9)
            Assert.Equal(0.1, point(1), 9)
        End Using
    End Sub

    ''' <summary>
    ''' Keeps only the level and the text of each message. The exception cause is dropped.
    ''' </summary>
    Friend NotInheritable Class MessageRecorder
        Inherits ImportListener

        Public ReadOnly Logged As New List(Of Tuple(Of MessageLevel, String))

        Public Overrides Sub OnLog(level As MessageLevel, message As String, cause As Exception)
            Logged.Add(Tuple.Create(level, message))
        End Sub
    End Class

    ''' <summary>
    ''' Understands only formulas of the form name-number or name/number, and puts its fixed width
    ''' in place of the name.
    ''' </summary>
    Private NotInheritable Class WidthResolver
        Implements IFunctionResolver

        Private ReadOnly _width As Double

        Public Sub New(width As Double)
            _width = width
        End Sub

        Public Function Resolve(formula As String) As Double Implements IFunctionResolver.Resolve
            ' Takes the part after the first "-" or "/". A formula with neither has no second part
            ' and throws IndexOutOfRangeException.
            Dim parts = formula.Split("-"c, "/"c)
            ' The invariant culture parses the number the same way on every machine, whatever its
            ' decimal separator.
            Dim right = Double.Parse(parts(1), Globalization.CultureInfo.InvariantCulture)
            Return If(formula.Contains("-"), _width - right, _width / right)
        End Function
    End Class
End Class
