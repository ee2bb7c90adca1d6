Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' A link that places an article of the library.
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class ArticleLink
    Inherits TransformableBXFObjectLink

    Public Sub New()
    End Sub

    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        MyBase.New(referenceId, transforms)
    End Sub
End Class
End Namespace
