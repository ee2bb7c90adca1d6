' Declares an XML-serializable link type whose behaviour comes entirely from its transformable
' base. Its constructors either leave it empty for the deserializer or forward a reference id and
' transformations to that base.
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

Namespace Schema
<Serializable(),
 AllowedInScene(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class CabinetGroupLink
    Inherits TransformableBXFObjectLink

    ''' <summary>
    ''' XmlSerializer needs a parameterless constructor to create the object before filling it from
    ''' XML.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' ParamArray accepts zero or more transformations inline and hands the array straight to the
    ''' base constructor.
    ''' </summary>
    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        MyBase.New(referenceId, transforms)
    End Sub

End Class
End Namespace
