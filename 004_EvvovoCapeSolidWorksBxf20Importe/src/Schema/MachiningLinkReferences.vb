' Groups MachiningLinkReference items under a single XML element so they serialize as a list. The
' collection lives as long as the object and cannot be swapped out.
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
Public Class MachiningLinkReferences

#Region "Constructor"

		Public Sub New()
			MyBase.New
			Me.machiningLinkReferenceField = New Collection(Of MachiningLinkReference)
		End Sub

#End Region

#Region "Properties"

		''' <summary>
		''' Callers change the contents by adding or removing through this getter. The XmlElement
		''' name makes each item a direct machiningLinkReference child.
		''' </summary>
		<XmlElement("machiningLinkReference")> _
		Public ReadOnly Property MachiningLinkReference() As Collection(Of MachiningLinkReference)
			Get
				Return Me.machiningLinkReferenceField
			End Get
		End Property

	#End Region

#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private machiningLinkReferenceField As Collection(Of MachiningLinkReference)

#End Region

End Class
End Namespace
