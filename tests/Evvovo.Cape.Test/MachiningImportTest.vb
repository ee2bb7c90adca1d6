Imports System.IO
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports SolidWorks.Interop.sldworks
Imports Res = Evvovo.Cape.SolidWorks.Bxf20.Importer.My.Resources.Resources

''' <summary>
''' Data/Machinings.bxf imported once through the add-in: a component for each kind of machining on
''' a catalogue panel (560 x 720 x 19 mm, its face at z = 0), and the geometry parts.
''' </summary>
Public NotInheritable Class MachiningImportFixture
    Implements IDisposable

    ''' <summary>
    ''' One add-in instance serves every test in the class, and Dispose below releases it.
    ''' </summary>
    Public ReadOnly Addin As New AddinFixture()
    ''' <summary>
    ''' Holds the text of the status window after the import. Tests search it for the formatted
    ''' error messages.
    ''' </summary>
    Public ReadOnly Status As String

    Public Sub New()
        ' Runs in the constructor, so the import happens once for the whole test class, because
        ' xUnit builds a class fixture once.
        Addin.Application.FileOpen(Path.Combine(Path.GetDirectoryName(ImporterFilesTest.SamplePath), "Machinings.bxf"))
        ' The status window's text is captured here, once, so every test reads the same import
        ' messages.
        Status = AddinImportTest.CloseStatusWindow()
    End Sub

    ''' <summary>
    ''' The features the import saved in a part, each as "name|type|parameters".
    ''' </summary>
    Public Function Features(fileName As String) As String()
        ' Reads the saved part as text lines, keeps those that start with "Feature: " and strips
        ' those 9 characters, leaving "name|type|parameters".
        Return File.ReadAllLines(Path.Combine(Addin.ImportDirectory, "Machinings", fileName)).
            Where(Function(l) l.StartsWith("Feature: ")).Select(Function(l) l.Substring(9)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Addin.Dispose()
    End Sub
End Class

<Collection("Runtime")>
Public Class MachiningImportTest
    Implements IClassFixture(Of MachiningImportFixture)

    Private ReadOnly _fx As MachiningImportFixture

    Public Sub New(fixture As MachiningImportFixture)
        _fx = fixture
    End Sub

    <Fact>
    Public Sub TheDrillingsOfAGroupAreMergedIntoOneSketchOnTheFaceAndOneCut()
        Dim features = _fx.Features("40100720PAIRPAIR.sldprt")

        ' Coordinates are in metres. Two circles of radius 4 mm, 32 mm apart on x, sit in one
        ' sketch at z = 0, the panel's face.
        Assert.Contains("Sketch2|ProfileFeature|profiles=circle 0.1,0.1,0,0.004/circle 0.132,0.1,0,0.004", features)
        ' One cut, 10 mm deep along -z, takes the whole merged sketch.
        Assert.Single(features, Function(f) f.StartsWith("Cut-Extrude1|Cut|sketch=Sketch2;depth=0.01;direction=0,0,-1;"))
        ' The drillings lie on the face, so no reference plane is created for them.
        Assert.DoesNotContain(features, Function(f) f.Contains("|RefPlane|origin="))
    End Sub

    <Fact>
    Public Sub AGridRepeatsItsDrillingInRowsAndColumns()
        Dim sketch = _fx.Features("40100720GRIDGRID.sldprt").Single(Function(f) f.StartsWith("Sketch2|"))

        ' Profiles are joined by "/", so six pieces mean the one drilling was repeated six times.
        Assert.Equal(6, sketch.Split("/"c).Length)
        Assert.Contains("circle 0.128,0.032,0,0.004", sketch)
    End Sub

    <Fact>
    Public Sub GroovesAndRabbetsAreCutFromRectanglesAlongTheirLength()
        Dim features = _fx.Features("40100720GROOVEGROOVE.sldprt")

        ' A groove 8 mm wide (y from 0.046 to 0.054) and 8 mm deep runs the full 0.56 m length of
        ' the panel. Only the start of the string is checked.
        Assert.Contains(features, Function(f) f.StartsWith("Cut-Extrude1|Cut|sketch=Sketch2;depth=0.008;direction=0,0,-1;profiles=polygon 0,0.046,0 0.56,0.046,0 0.56,0.054"))
        ' The rabbet's rectangle is 20 mm wide (y from 0.69 to 0.71) and is cut 9 mm deep.
        Assert.Contains("Cut-Extrude2|Cut|sketch=Sketch3;depth=0.009;direction=0,0,-1;profiles=polygon 0,0.69,0 0.56,0.69,0 0.56,0.71,0 0,0.71,0", features)
    End Sub

    <Fact>
    Public Sub CutsReuseAPlaneOnlyWhereItLies()
        Dim features = _fx.Features("40100720CUTCUT.sldprt")

        ' Two planes normal to x, at x = 0.5 and x = 0.4.
        Assert.Contains("Plane1|RefPlane|origin=0.5,0,0;normal=1,0,0", features)
        Assert.Contains("Plane2|RefPlane|origin=0.4,0,0;normal=1,0,0", features)
        ' Index 2 of the split is the parameter part. The first two cuts lie on x = 0.5 and share
        ' Plane1; the third lies on x = 0.4 and gets Plane2.
        Assert.Equal({"plane=Plane1;flip=True", "plane=Plane1;flip=True", "plane=Plane2;flip=True"},
                     features.Where(Function(f) f.Contains("|SurfaceCut|")).Select(Function(f) f.Split("|"c)(2)))
    End Sub

    <Fact>
    Public Sub ChamfersAndRoundingsTakeTheirEdgeAndOneWithoutAnEdgeIsReported()
        Dim features = _fx.Features("40100720CHAMFERCHAMFER.sldprt")

        ' The chamfer takes the edge from the origin to (0.56, 0, 0), the panel's long side along
        ' x, with 2 mm on each side.
        Assert.Contains("Chamfer1|Chamfer|distance1=0.002;distance2=0.002;edges=0,0,0>0.56,0,0", features)
        ' Exactly one fillet exists. The rounding that found no edge is missing here and reported
        ' in the status below.
        Assert.Equal({"Fillet1|Fillet|radius=0.003;edges=0,0.72,0>0,0,0"}, features.Where(Function(f) f.Contains("|Fillet|")))
        Assert.Contains(String.Format(Res.FailedToApplyMachiningTo, Res.BxfTypeRounding, "ROUNDING", "40100720CHAMFERCHAMFER.sldprt"), _fx.Status)

        Using swApp As New SolidApplication(_fx.Addin.Application, False),
              part = CType(swApp.OpenDocument(Path.Combine(_fx.Addin.ArticleDirectory, "40100720.sldprt"), False), SolidPart),
              ctx As New Bxf20.Importer.SwxContext(swApp)
            ' No edge spans from the origin to x = 0.3, because the panel edge along x runs to
            ' 0.56, so nothing is expected back.
            Assert.Empty(part.FindEdges(ctx, Coordinates.Zero, New Coordinates(0.3, 0, 0)))
            ' Takes the first two edges of the first body for a direct call to CreateChamfer.
            Dim edges = CType(CType(CType(part.Part.GetBodies2(0, False), Object())(0), Body2).GetEdges(), Object()).Take(2).Cast(Of Edge)()
            part.CreateChamfer(edges, 0.001)
            part.Save(Path.Combine(_fx.Addin.Directory, "chamfered.sldprt"), True)
            swApp.CloseDocument(part.Model)
        End Using
        ' The saved chamfer line must have exactly one "/", meaning both edges ended up in one
        ' feature.
        Assert.Contains(File.ReadAllLines(Path.Combine(_fx.Addin.Directory, "chamfered.sldprt")), Function(l) l.StartsWith("Feature: Chamfer1|") AndAlso l.Split("/"c).Length = 2)
    End Sub

    <Fact>
    Public Sub GeometryPartsAreExtrudedFromTheirFloorAndADepthOf0Fails()
        ' The board outline is 0.6 by 0.4 m, extruded 19 mm along +z from its floor at z = 0.
        Assert.Contains("Boss-Extrude1|Extrusion|sketch=Sketch1;depth=0.019;direction=0,0,1;profiles=polygon 0,0,0 0.6,0,0 0.6,0.4,0 0,0.4,0", _fx.Features("BOARD-BOARD.sldprt"))
        ' A rod is a circle of radius 15 mm at the origin, extruded 0.8 m.
        Assert.Contains("Boss-Extrude1|Extrusion|sketch=Sketch1;depth=0.8;direction=0,0,1;profiles=circle 0,0,0,0.015", _fx.Features("ROD-ROD.sldprt"))
        ' The corner's profile is a triangle with both legs 0.3 m.
        Assert.Contains("Boss-Extrude1|Extrusion|sketch=Sketch1;depth=0.019;direction=0,0,1;profiles=polygon 0,0,0 0.3,0,0 0,0.3,0", _fx.Features("CORNER-CORNER.sldprt"))
        ' A geometry part with a depth of 0 adds this message to the status.
        Assert.Contains(Res.InvalidExtrusionDepth, _fx.Status)
        ' That part is never saved.
        Assert.False(File.Exists(Path.Combine(_fx.Addin.ImportDirectory, "Machinings", "FLAT-FLAT.sldprt")))
    End Sub

    <Fact>
    Public Sub MachiningsOfAnAssemblyArticleAreLeftOut()
        ' Removing the assembly's path from the status leaves the message as it reads when
        ' formatted with an empty path.
        Assert.Contains(String.Format(Res.CannotApplyMachiningsToAssemblies, ""), _fx.Status.Replace(Path.Combine(_fx.Addin.ArticleDirectory, "40300000.sldasm"), ""))
        ' The assembly's file is still written, but it contains no cut and no profile sketch.
        Assert.DoesNotContain(_fx.Features("40300000.sldasm"), Function(f) f.Contains("|Cut|") OrElse f.Contains("|ProfileFeature|"))
    End Sub
End Class
