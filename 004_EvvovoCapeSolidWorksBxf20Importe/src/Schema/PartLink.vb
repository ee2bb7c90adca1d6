Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' The type and root element use the bxf2 namespace, and IsNullable lets a Nothing root be written
''' as a nil element.
''' </summary>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class PartLink
    Inherits TransformableBXFObjectLink

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor. There is no AllowedInScene mark.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' With no transformations given, ParamArray passes an empty array, not Nothing.
    ''' </summary>
    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        ' Both arguments go unchanged to the base constructor.
        MyBase.New(referenceId, transforms)
    End Sub

End Class
End Namespace
