' Abstract XML-serializable base of the BXF 2 schema objects. It carries an optional description
' element, a parameter list and a uid attribute. The XmlInclude list registers the derived schema
' types, so XmlSerializer can read and write a derived instance wherever BxfObject is declared.
' ParametersSpecified follows XmlSerializer's "Specified" naming pattern, so an empty parameter
' list produces no parameters element.
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel

Namespace Schema

''' <summary>
''' A derived type missing from this list makes XmlSerializer fail when it meets an instance of that
''' type typed as BxfObject.
''' </summary>
<System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
<Serializable(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=true),  _
XmlInclude(GetType(Schema.InheritedMachining)),  _
XmlInclude(GetType(Schema.Geometry)),  _
XmlInclude(GetType(Schema.Cylinder)),  _
XmlInclude(GetType(Schema.Prism)),  _
XmlInclude(GetType(Schema.Box)),  _
XmlInclude(GetType(Schema.ReferenceableBXFObject)),  _
XmlInclude(GetType(Schema.Machining)),  _
XmlInclude(GetType(Schema.Chamfer)),  _
XmlInclude(GetType(Schema.Rounding)),  _
XmlInclude(GetType(Schema.Drilling)),  _
XmlInclude(GetType(Schema.Groove)),  _
XmlInclude(GetType(Schema.GrooveTemplate)),  _
XmlInclude(GetType(Schema.Rabbet)),  _
XmlInclude(GetType(Schema.RabbetTemplate)),  _
XmlInclude(GetType(Schema.Cut)),  _
XmlInclude(GetType(Schema.CutTemplate)),  _
XmlInclude(GetType(Schema.MachiningGroup)),  _
XmlInclude(GetType(Schema.GridMachining)),  _
XmlInclude(GetType(Schema.Component)),  _
XmlInclude(GetType(Schema.Article)),  _
XmlInclude(GetType(Schema.Part)),  _
XmlInclude(GetType(Schema.FunctionUnit)),  _
XmlInclude(GetType(Schema.Container)),  _
XmlInclude(GetType(Schema.Cabinet)),  _
XmlInclude(GetType(Schema.CabinetGroup)),  _
XmlInclude(GetType(Schema.BXFObjectLink)),  _
XmlInclude(GetType(Schema.TransformableBXFObjectLink)),  _
XmlInclude(GetType(Schema.ComponentLink)),  _
XmlInclude(GetType(Schema.ContainerLink)),  _
XmlInclude(GetType(Schema.FunctionUnitLink)),  _
XmlInclude(GetType(Schema.PartLink)),  _
XmlInclude(GetType(Schema.CabinetLink)),  _
XmlInclude(GetType(Schema.CabinetGroupLink)),  _
XmlInclude(GetType(Schema.ReferenceableBXFObjectLink)),  _
XmlInclude(GetType(Schema.TransformableReferenceableBXFObjectLink)),  _
XmlInclude(GetType(Schema.MachiningLink)),  _
XmlInclude(GetType(Schema.MachiningVariantLink)),  _
XmlInclude(GetType(Schema.MachiningGroupLink)),  _
XmlInclude(GetType(Schema.MachiningGroupVariantLink)),  _
XmlInclude(GetType(Schema.MachiningGroupLinkReference)),  _
XmlInclude(GetType(Schema.MachiningLinkReference)),  _
XmlInclude(GetType(Schema.ArticleLink)),  _
XmlInclude(GetType(Schema.Node))>  _
Public MustInherit Class BxfObject

    ''' <summary>
    ''' The description is written as a child element; a Nothing value produces no element.
    ''' </summary>
    <XmlElement("description")>
    Public Property Description As String

    Public ReadOnly Property ParametersSpecified() As Boolean
        Get
            ' Example: with zero parameters this returns False and no <parameters> element is
            ' written. With two parameters it returns True and both are written.
            Return Me.Parameters.Count > 0
        End Get
    End Property

    <XmlArrayItem("parameter", IsNullable:=False)>
    <XmlArray("parameters")>
    Public ReadOnly Property Parameters() As Collection(Of Parameter) = New Collection(Of Parameter)

    ''' <summary>
    ''' Serialized as the "uid" attribute of the element.
    ''' </summary>
    <XmlAttribute("uid")>
    Public Property Uid As String

End Class

End Namespace
