' Serializable link whose constructors forward a reference id and transformations to the
' transformable base. Unlike the cabinet and function unit links, it carries no AllowedInScene
' attribute.
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

Namespace Schema
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class ComponentLink
    Inherits TransformableBXFObjectLink

    ''' <summary>
    ''' Parameterless form used by XmlSerializer during reading.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        MyBase.New(referenceId, transforms)
    End Sub

    ''' <summary>
    ''' The override only returns the base result, so the import instance comes unchanged from the
    ''' transformable base using the same context.
    ''' </summary>
    Public Overrides Function GetImportInstance(ctx As ImportContext) As IComponentInstance
        Return MyBase.GetImportInstance(ctx)
    End Function

End Class
End Namespace
