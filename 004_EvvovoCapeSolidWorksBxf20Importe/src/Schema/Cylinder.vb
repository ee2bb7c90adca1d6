' Describes a cylinder geometry by radius and height. It fills the two hooks it overrides from
' Geometry: DrawFloor sketches the circular floor, and ExtrusionDepth supplies the height taken
' from ZValue.
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Schema

<Serializable>
<System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
<System.ComponentModel.DesignerCategory("code")>
<XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
<XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Cylinder
    Inherits Geometry

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private radiusField As Double

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private zValueField As Double

    Public Overrides ReadOnly Property DisplayTypeName As String
        Get
            Return My.Resources.BxfTypeCylinder
        End Get
    End Property

    Protected Overrides ReadOnly Property ExtrusionDepth As Double
        Get
            Return ZValue
        End Get
    End Property

    Protected Overrides Sub DrawFloor(ctx As ImportContext, part As SolidPart)
        ' The sketch manager and circle are COM objects, so both are released explicitly once the
        ' circle exists.
        Dim sm As Global.SolidWorks.Interop.sldworks.SketchManager = part.Model.SketchManager

        ' The circle is centred on the sketch origin, and its radius is converted from model units
        ' into SolidWorks units by the context's unit translator; a Nothing result means
        ' SolidWorks could not draw it.
        Dim circle = sm.CreateCircleByRadius(0, 0, 0, ctx.UnitTranslator.TranslateToSwx(Radius))
        If circle Is Nothing Then
            Throw New SolidWorksException(My.Resources.FailedToDrawCircle)
        End If

        System.Runtime.InteropServices.Marshal.ReleaseComObject(circle)
        System.Runtime.InteropServices.Marshal.ReleaseComObject(sm)
    End Sub

    <XmlElement("radius")>
    Public Property Radius As Double
        Get
            Return radiusField
        End Get
        Set(value As Double)
            radiusField = value
        End Set
    End Property

    <XmlElement("zValue")>
    Public Property ZValue As Double
        Get
            Return zValueField
        End Get
        Set(value As Double)
            zValueField = value
        End Set
    End Property
End Class


End Namespace
