' Holds the articleLink elements of an XML document section as a collection that is created in the
' constructor and exposed through a getter only.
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
Public Class ArticleLinks

	#Region "Constructor"

		Public Sub New()
			MyBase.New
			Me.articleLinkField = New Collection(Of ArticleLink)
		End Sub

	#End Region

#Region "Properties"

		''' <summary>
		''' Each item is read and written as a repeated articleLink element directly inside this
		''' one; XmlSerializer fills the existing collection because there is no setter.
		''' </summary>
		<XmlElement("articleLink")> _
		Public ReadOnly Property ArticleLink() As Collection(Of ArticleLink)
			Get
				Return Me.articleLinkField
			End Get
		End Property

#End Region


#Region "Fields"

		<System.Diagnostics.DebuggerBrowsableAttribute(System.Diagnostics.DebuggerBrowsableState.Never)>
		Private articleLinkField As Collection(Of ArticleLink)

#End Region

End Class
End Namespace
