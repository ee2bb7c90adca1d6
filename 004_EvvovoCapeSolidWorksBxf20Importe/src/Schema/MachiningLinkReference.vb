Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' Refers by its id to a machining link of the same file.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class MachiningLinkReference
    Inherits ReferenceableBXFObjectLink

    Public Sub New()
    End Sub

    Public Sub New(id As String, referenceId As String)
        MyBase.New(id, referenceId)
    End Sub
End Class
End Namespace
