' Holds MachiningLink entries as the children of one XML element, with the collection fixed at
' construction and filled through its getter.
Imports System.CodeDom.Compiler
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Schema
<SerializableAttribute(), _
 GeneratedCodeAttribute("xsdplus", "7.0.0.0"), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"), _
 XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
Public Class MachiningLinks

#Region "Constructor"

		Public Sub New()
			MyBase.New
			Me.machiningLinkField = New Collection(Of MachiningLink)
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Repeated machiningLink elements map one to one onto items here, and an empty collection
		''' writes no child elements at all.
		''' </summary>
		<XmlElement("machiningLink")> _
		Public ReadOnly Property MachiningLink() As Collection(Of MachiningLink)
			Get
				Return Me.machiningLinkField
			End Get
		End Property

#End Region

#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private machiningLinkField As Collection(Of MachiningLink)

#End Region

End Class
End Namespace
