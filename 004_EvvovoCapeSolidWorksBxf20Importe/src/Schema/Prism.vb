Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Schema
''' <summary>
''' A body extruded from a polygon: the floor's corners ("x y", in the floor plane) in order, and
''' the depth of the extrusion.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Prism
    Inherits Geometry

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each corner is stored through Coordinates2D.ToString, the same "x y" text that the floor's
    ''' point elements hold.
    ''' </summary>
    Public Sub New(depth As Double, ParamArray floor As Coordinates2D())
        Me.Depth = depth
        For Each corner As Coordinates2D In floor
            Me.Floor.Add(corner.ToString())
        Next
    End Sub

    ''' <summary>
    ''' Corners are kept as text and only parsed in DrawFloor. Their order is the order of the
    ''' polygon's edges.
    ''' </summary>
    <XmlArrayItem("point", IsNullable:=False)>
    <XmlArray("floor")>
    Public ReadOnly Property Floor As Collection(Of String) = New Collection(Of String)

    <XmlElement("depth")>
    Public Property Depth As Double

    ''' <summary>
    ''' Hands the prism's depth to the base Geometry as the length of the extrusion.
    ''' </summary>
    Protected Overrides ReadOnly Property ExtrusionDepth As Double
        Get
            Return Depth
        End Get
    End Property

    ''' <summary>
    ''' Draws the closed polygon of the floor's corners.
    ''' </summary>
    Protected Overrides Sub DrawFloor(ctx As ImportContext, part As SolidPart)
        ' Appending " 0" turns each "x y" corner into a 3D coordinate with z 0 before parsing. For
        ' example, "100 50" becomes "100 50 0". The corner is then translated into SolidWorks
        ' units.
        Dim corners = Floor.Select(Function(c) Coordinates.Parse(c & " 0")).Select(Function(c) ctx.UnitTranslator.TranslateToSwx(c)).ToList()
        ' Fewer than three corners enclose no area, so no profile could be extruded.
        If corners.Count < 3 Then Throw New InvalidOperationException(My.Resources.InvalidEdgeDefinition)
        Dim sketchManager As Global.SolidWorks.Interop.sldworks.SketchManager = part.Model.SketchManager
        Try
            ' One line is drawn per corner, which gives as many edges as there are corners.
            For i As Integer = 0 To corners.Count - 1
                Dim fromCorner = corners(i)
                ' The modulo joins the last corner back to the first and closes the polygon. With
                ' 4 corners, i = 3 draws to corners(0).
                Dim toCorner = corners((i + 1) Mod corners.Count)
                ' Only X and Y are used, in the sketch plane at z 0.
                Dim line = sketchManager.CreateLine(fromCorner.X, fromCorner.Y, 0, toCorner.X, toCorner.Y, 0)
                ' A Nothing line means the sketch call failed. Lines drawn before it stay in the
                ' sketch when this throws.
                If line Is Nothing Then Throw New SolidWorksException(My.Resources.FailedToCreateRectangleByLine)
                ' Each line's COM reference is released at once, since only its creation is
                ' checked.
                Marshal.ReleaseComObject(line)
            Next
        Finally
            ' Finally releases the sketch manager's COM reference even when a line fails.
            Marshal.ReleaseComObject(sketchManager)
        End Try
    End Sub
End Class
End Namespace
