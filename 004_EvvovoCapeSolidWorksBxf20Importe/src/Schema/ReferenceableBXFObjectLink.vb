Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' A link that has an id of its own, so that other links can refer to it.
''' </summary>
<Serializable(),
 XmlInclude(GetType(TransformableReferenceableBXFObjectLink)),
 XmlInclude(GetType(MachiningLinkReference)),
 XmlInclude(GetType(MachiningGroupLinkReference)),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class ReferenceableBXFObjectLink
    Inherits BXFObjectLink

    Public Sub New()
    End Sub

    Public Sub New(id As String, referenceId As String)
        MyBase.New(referenceId)
        Me.Id = id
    End Sub

    <XmlAttribute("id", DataType:="ID")>
    Public Property Id As String
End Class
End Namespace
