Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet

Namespace Schema
''' <summary>
''' A link to a machining of a snippet that applies to one variant only (see SnippetUtils.FilterForVariant).
''' </summary>
<Serializable(),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=True)>
Public Class MachiningVariantLink
    Inherits MachiningLink
    Implements IFilterable

    Public Sub New()
    End Sub

    Public Sub New(id As String, referenceId As String, [variant] As String, ParamArray transforms As Transformation())
        MyBase.New(id, referenceId, transforms)
        Me.Variant = [variant]
    End Sub

    <XmlAttribute("variant")>
    Public Property [Variant] As String Implements IFilterable.Variant
End Class
End Namespace
