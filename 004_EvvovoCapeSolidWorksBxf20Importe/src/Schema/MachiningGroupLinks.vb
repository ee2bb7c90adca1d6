' Serializable container that maps a list of machiningGroupLink elements to a collection of
' MachiningGroupLink objects, owned by the instance and never replaced.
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
Public Class MachiningGroupLinks

	#Region "Constructor"

		Public Sub New()
			MyBase.New
			' This must exist before deserialization, since XmlSerializer can only add to a
			' read-only collection property that already holds an instance.
			Me.machiningGroupLinkField = New Collection(Of MachiningGroupLink)
		End Sub

	#End Region

#Region "Properties"

		<XmlElement("machiningGroupLink")> _
		Public ReadOnly Property MachiningGroupLink() As Collection(Of MachiningGroupLink)
			Get
				Return Me.machiningGroupLinkField
			End Get
		End Property

#End Region

	#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private machiningGroupLinkField As Collection(Of MachiningGroupLink)

	#End Region

End Class
End Namespace
