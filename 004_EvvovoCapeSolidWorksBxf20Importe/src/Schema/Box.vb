' Box geometry, stored as an XML-serializable extent string in the bxf2 namespace. Its overrides
' of Geometry supply two pieces of the shape. ExtrusionDepth is the Z component of the extent.
' DrawFloor sketches a corner rectangle in the part's SolidWorks sketch, running from the origin
' to the extent's X and Y. Both parse Extent again each time they run, so the string must hold a
' value that Coordinates.Parse accepts.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports SolidWorks.Interop.sldworks
Imports Res = Evvovo.Cape.SolidWorks.Bxf20.Importer.My.Resources.Resources

Namespace Schema
  <Serializable()> _
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
  <DesignerCategory("code")> _
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")> _
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
  Public Class Box
    Inherits Geometry

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private extentField As String

    Public Overrides ReadOnly Property DisplayTypeName As String
      Get
        Return Res.BxfTypeBox
      End Get
    End Property

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Stores the coordinates as their string form, which is what the Extent property serializes.
    ''' </summary>
    Public Sub New(extent As Coordinates)
      MyClass.New()
      Me.Extent = extent.ToString()
    End Sub

    ''' <summary>
    ''' Parses Extent on every read and returns its Z component, so a missing or unparsable extent
    ''' fails here.
    ''' </summary>
    Protected Overrides ReadOnly Property ExtrusionDepth As Double
      Get
        Return Coordinates.Parse(Extent).Z
      End Get
    End Property

    Protected Overrides Sub DrawFloor(ctx As ImportContext, part As SolidPart)
      ' The extent is converted to SolidWorks units before sketching, so an extent of "2 3 1"
      ' yields corners (0,0) and the translated (2,3).
      Dim ext As Coordinates = Coordinates.Parse(Me.Extent)
      Dim swxExtent As Coordinates = ctx.UnitTranslator.TranslateToSwx(ext)

      Dim sketchMgr As SketchManager = DirectCast(part, SolidDocument).Model.SketchManager
      Dim segments() =
        CType(sketchMgr.CreateCornerRectangle(0, 0, 0, swxExtent.X, swxExtent.Y, 0),
              Object())

      ' A Nothing result means SolidWorks did not create the rectangle, and the import stops with
      ' an exception rather than going on without a floor.
      If segments Is Nothing Then
        Throw New SolidWorksException(Res.FailedToCreateCornerRectangle)
      End If
      ' The segment and sketch manager references are only needed for the creation call, so their
      ' COM references are released here.
      MarshalUtils.ReleaseComList(Of Object)(segments)
      Marshal.ReleaseComObject(sketchMgr)
    End Sub

    <XmlElement("extent")> _
    Public Property Extent() As String
      Get
        Return Me.extentField
      End Get
      Set(ByVal value As String)
        Me.extentField = value
      End Set
    End Property
  End Class
End Namespace
