' Serializable link to a machining group. It forwards an id, a reference id and transformations to
' its referenceable base, and marks itself with IMachiningLink. XmlInclude lets the serializer
' read and write MachiningGroupVariantLink in its place.
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 XmlInclude(GetType(MachiningGroupVariantLink)),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class MachiningGroupLink
    Inherits TransformableReferenceableBXFObjectLink
    Implements IMachiningLink

    Public Sub New()
    End Sub

    Sub New(ByVal id As String, ByVal referenceId As String, ByVal ParamArray transforms() As Transformation)
        MyBase.New(id, referenceId, transforms)
    End Sub

    ''' <summary>
    ''' This overload accepts any sequence of transformations, such as a list or a LINQ result,
    ''' instead of an array.
    ''' </summary>
    Sub New(ByVal id As String, ByVal referenceId As String, ByVal transforms As IEnumerable(Of Transformation))
        MyBase.New(id, referenceId, transforms)
    End Sub

End Class
End Namespace
