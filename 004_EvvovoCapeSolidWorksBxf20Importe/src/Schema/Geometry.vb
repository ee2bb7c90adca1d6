Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Evvovo.Cape.Logging
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Extensions
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

#Region "G e n e r a t e d  -  D o  n o t  m o d i f y"
Namespace Schema
  ''' <summary>
  ''' Base for shapes built as a single extrusion. A subclass sketches its outline on the floor
  ''' plane and supplies the depth, and Import turns both into a new part.
  ''' </summary>
  <Serializable>
  <XmlInclude(GetType(Cylinder))>
  <XmlInclude(GetType(Prism))>
  <XmlInclude(GetType(Box))>
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
  <DesignerCategory("code")>
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
  Public MustInherit Class Geometry
    Inherits BxfObject
    Implements IImportable
    Implements IMachinable

    ''' <summary>
    ''' The extrustion depth of the geometry.
    ''' </summary>
    Protected MustOverride ReadOnly Property ExtrusionDepth As Double

    ''' <summary>
    ''' Draws the floor plane to the newly created part.
    ''' </summary>
    ''' <param name="ctx">The import context.</param>
    ''' <param name="part">The part.</param>
    ''' <remarks>In the BXF coordinate system, the floor is the xy plane.</remarks>
    Protected MustOverride Sub DrawFloor(ctx As ImportContext, part As SolidPart)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The (internal) type name of this BXF object for logging purposes.
    ''' </summary>
    ''' <returns>The type name.</returns>
    Public Overridable ReadOnly Property DisplayTypeName As String Implements IImportable.DisplayTypeName
      Get
        Return My.Resources.BxfTypeGeometry
      End Get
    End Property

    ''' <summary>
    ''' Imports this BXF object into a SolidWorks document.
    ''' </summary>
    ''' <param name="ctx">The import context.</param>
    ''' <returns>The imported document.</returns>
    Public Overridable Function [Import](ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
      Dim wrapper = Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.SolidWorksUtils.CreateNewPart(ctx.BxfContext)

      ' The floor normal is the BXF z axis converted to SolidWorks units, so the plane passes
      ' through the origin perpendicular to z.
      Dim normal = ctx.UnitTranslator.TranslateToSwxUnitVector(ctx.BxfContext, Coordinates.OrientZ)
      Dim isNewPlane As Boolean
      Dim floorPlane = wrapper.Value.GetOrCreatePlane(ctx.BxfContext, normal, Coordinates.Zero, isNewPlane)
      ' The plane must be selected before CreateSketch so the sketch opens on it. The COM
      ' reference is released before throwing so it is not left held.
      If Not floorPlane.Select2(False, -1) Then
        Marshal.ReleaseComObject(floorPlane)
        Throw New SolidWorksException(My.Resources.FailedToSelectStandardPlane)
      End If
      Marshal.ReleaseComObject(floorPlane)
      Marshal.ReleaseComObject(normal)

      wrapper.Value.CreateSketch()

      ' Sketch updates stay off while the outline is drawn. The Finally turns them back on even if
      ' DrawFloor throws.
      DirectCast(wrapper.Value, SolidDocument).ToggleSketchUpdate(False)
      Try
        DrawFloor(ctx, wrapper.Value)
      Finally
        DirectCast(wrapper.Value, SolidDocument).ToggleSketchUpdate(True)
      End Try

      Dim depth = ExtrusionDepth
      ' Only zero is rejected here. Any other depth, negative included, goes to the extrusion
      ' after unit conversion.
      If depth = 0 Then Throw New InvalidOperationException(My.Resources.InvalidExtrusionDepth)
      ' The isNewPlane flag from GetOrCreatePlane is handed on to the extrusion.
      Dim extrusion = wrapper.Value.ExtrudeActiveSketch(ctx.UnitTranslator.TranslateToSwx(depth), isNewPlane)
      Marshal.ReleaseComObject(extrusion)

      Return wrapper
    End Function

    ''' <summary>
    ''' Geometries have no id or name of their own, so both display values are Nothing.
    ''' </summary>
    Public ReadOnly Property DisplayId As String Implements IImportable.DisplayId
      Get
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements IImportable.DisplayName
      Get
        Return Nothing
      End Get
    End Property
  End Class
End Namespace
#End Region
