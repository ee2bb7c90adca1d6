Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

Namespace Schema
''' <summary>
''' A link that places a container of the library.
''' </summary>
<Serializable(),
 AllowedInScene(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class ContainerLink
    Inherits TransformableBXFObjectLink

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor so it can create the link before it fills
    ''' in the id and transformations from the XML.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a container link in code. The base class keeps the referenced id and copies the
    ''' transformations in the order they are given.
    ''' </summary>
    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        MyBase.New(referenceId, transforms)
    End Sub
End Class
End Namespace
