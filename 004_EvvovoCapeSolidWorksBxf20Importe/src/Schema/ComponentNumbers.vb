' Carries a list of component numbers as plain strings, serialized as repeated componentNumber
' elements under one container element.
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
	Public Class ComponentNumbers

		#Region "Constructor"

			Public Sub New()
				MyBase.New
				' This is created up front because the property below is read-only. XmlSerializer
				' and callers both add to this same instance, and an element with no children
				' leaves it empty rather than Nothing.
				Me.componentNumberField = New Collection(Of String)
			End Sub

		#End Region

		#Region "Properties"

			<XmlElement("componentNumber")> _
			Public ReadOnly Property ComponentNumber() As Collection(Of String)
				Get
					Return Me.componentNumberField
				End Get
			End Property

		#End Region

		#Region "Fields"

			<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
			Private componentNumberField As Collection(Of String)

		#End Region

	End Class
End Namespace
