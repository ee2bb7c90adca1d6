' Wraps MachiningGroupLinkReference items for XML serialization. The constructor creates the one
' collection, and the read-only property hands out that same instance for both reading and
' filling.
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
Public Class MachiningGroupLinkReferences

	#Region "Constructor"

		Public Sub New()
			MyBase.New
			Me.machiningGroupLinkReferenceField = New Collection(Of MachiningGroupLinkReference)
		End Sub

	#End Region

#Region "Properties"

		''' <summary>
		''' Items appear as sibling machiningGroupLinkReference elements with no inner wrapper.
		''' Because the collection is shared, whatever callers change through this getter is what
		''' gets serialized.
		''' </summary>
		<XmlElement("machiningGroupLinkReference")> _
		Public ReadOnly Property MachiningGroupLinkReference() As Collection(Of MachiningGroupLinkReference)
			Get
				Return Me.machiningGroupLinkReferenceField
			End Get
		End Property

#End Region

#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private machiningGroupLinkReferenceField As Collection(Of MachiningGroupLinkReference)

#End Region

End Class
End Namespace
