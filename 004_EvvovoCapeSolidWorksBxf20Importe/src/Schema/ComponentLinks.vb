' Maps a container element to a collection of ComponentLink items for XmlSerializer. The
' collection exists from construction, so the getter never yields Nothing.
#Region "Imports Statements"

Imports System.CodeDom.Compiler
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization

#End Region

Namespace Schema
<SerializableAttribute(), _
 GeneratedCodeAttribute("xsdplus", "7.0.0.0"), _
 DesignerCategoryAttribute("code"), _
 XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"), _
 XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
Public Class ComponentLinks

	#Region "Constructor"

		Public Sub New()
			MyBase.New
			Me.componentLinkField = New Collection(Of ComponentLink)
		End Sub

	#End Region

	#Region "Properties"

		''' <summary>
		''' With no setter, deserialization adds each componentLink child element to the collection
		''' built in the constructor, in the order the elements are read.
		''' </summary>
		<XmlElement("componentLink")> _
		Public ReadOnly Property ComponentLink() As Collection(Of ComponentLink)
			Get
				Return Me.componentLinkField
			End Get
		End Property

	#End Region

	#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private componentLinkField As Collection(Of ComponentLink)

	#End Region

End Class
End Namespace
