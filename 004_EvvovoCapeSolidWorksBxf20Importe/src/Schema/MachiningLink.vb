' Serializable machining link that adds equality and cloning to its referenceable, transformable
' base. Equality compares the reference id and the transformation lists. Clone produces the fresh
' copies to which GridMachining appends grid translations. XmlInclude admits MachiningVariantLink
' wherever this type is serialized.
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 XmlInclude(GetType(MachiningVariantLink)),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class MachiningLink
    Inherits TransformableReferenceableBXFObjectLink
    Implements IEquatable(Of MachiningLink), ICloneable, IMachiningLink

    Public Sub New()
    End Sub

    Public Sub New(ByVal id As String, ByVal referenceId As String, ByVal ParamArray transforms() As Transformation)
        MyBase.New(id, referenceId, transforms)
    End Sub

    Public Sub New(ByVal id As String, ByVal referenceId As String, ByVal transforms As IEnumerable(Of Transformation))
        MyBase.New(id, referenceId, transforms)
    End Sub

    ''' <summary>
    ''' Returns False for Nothing or for any object that is not a MachiningLink. Derived types such
    ''' as MachiningVariantLink pass the TryCast.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As MachiningLink = TryCast(obj, MachiningLink)
        If other IsNot Nothing Then
            Return Equals(other)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' RefId is compared with the invariant culture, and Transformation.Equals then decides on the
    ''' two lists. Passing Nothing dereferences other and throws.
    ''' </summary>
    Public Overloads Function Equals(other As MachiningLink) As Boolean Implements IEquatable(Of MachiningLink).Equals
        If Not String.Equals(RefId, other.RefId, StringComparison.InvariantCulture) Then
            Return False
        Else
            Return Transformation.Equals(Me.Transformations, other.Transformations)
        End If
    End Function

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Copies Description, ReferenceId and each transformation into the new instance's own list, so
    ''' adding to the clone's Transformations leaves the source list unchanged. The result is always
    ''' a plain MachiningLink, even when cloning a derived link.
    ''' </summary>
    Public Function Clone() As MachiningLink
        Dim result As New MachiningLink With {.Description = Description, .ReferenceId = ReferenceId}
        For Each item As Transformation In Me.Transformations
            result.Transformations.Add(item)
        Next
        Return result
    End Function

End Class

End Namespace
