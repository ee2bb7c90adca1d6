Option Explicit On
Option Strict On
Option Infer On

Imports System
Imports System.Diagnostics
Imports System.Text
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO
Imports System.Xml
Imports System.Runtime.Serialization

Namespace Extensibility
	''' <summary>
	''' Represents an XML string that can be deserialized when actually read.
	''' </summary>
	<Serializable()>
	<DebuggerDisplay("{Xml,nq}")>
	Public Class XmlString
		Implements IXmlSerializable

		''' <summary>
		''' The the escaped XML text.
		''' </summary>
		Public Property Xml As String

		Public ReadOnly Property IsEmpty As Boolean
			Get
				Return String.IsNullOrEmpty(Xml)
			End Get
		End Property

		Public Sub New()
		End Sub

		Public Sub New(xml As String)
			Me.Xml = xml
		End Sub

		Public Sub New(serializable As Object)
			Me.New(serializable, Nothing)
		End Sub

		''' <summary>
		''' With no serializedType, the runtime type of serializable is used, so serializable must
		''' not be Nothing.
		''' </summary>
		Public Sub New(serializable As Object, knownTypes As Type())
			Serialize(serializable, Nothing, knownTypes)
		End Sub

		''' <summary>
		''' Serializes has object into XmlString.
		''' </summary>
		''' <param name="serializable">Object to serialize.</param>
		Public Sub Serialize(serializable As Object)
			Serialize(serializable, Nothing, Nothing)
		End Sub

		''' <summary>
		''' Serializes has object into XmlString.
		''' </summary>
		''' <param name="serializable">Object to serialize.</param>
		''' <param name="knownTypes">Types to know when serializing.</param>
		Public Sub Serialize(serializable As Object, knownTypes As Type())
			Serialize(serializable, Nothing, knownTypes)
		End Sub

		''' <summary>
		''' Serializes has object into XmlString.
		''' </summary>
		''' <param name="serializable">Object to serialize.</param>
		''' <param name="serializedType">Type to use when serializing.</param>
		''' <param name="knownTypes">Types to know when serializing.</param>
		Public Sub Serialize(serializable As Object, serializedType As Type, knownTypes As Type())
			Dim sb As New StringBuilder
			' The declaration is omitted so that WriteXml can emit the text raw inside an outer
			' document.
			Dim settings As New XmlWriterSettings With {
				.OmitXmlDeclaration = True
			}
			' Xml is assigned only after the writer is disposed, which flushes its pending output
			' into sb.
			Using xw As XmlWriter = XmlWriter.Create(sb, settings)
				FlexibleSerialize(serializable, xw, serializedType, knownTypes)
			End Using

			Me.Xml = sb.ToString
		End Sub

		''' <summary>
		''' Deserializes to give type.
		''' </summary>
		''' <param name="type">Type to deserialize as.</param>
		''' <returns>Deserialized object.</returns>
		Public Function Deserialize(type As Type) As Object
			Return Deserialize(type, Nothing)
		End Function

		''' <summary>
		''' Deserializes to give type.
		''' </summary>
		''' <param name="type">Type to deserialize as.</param>
		''' <param name="knownTypes">Types which should be known during the deserialization.</param>
		''' <returns>Deserialized object.</returns>
		Public Function Deserialize(type As Type, knownTypes As Type()) As Object
			' Xml must not be Nothing, because StringReader rejects a null string.
			Using sr As StringReader = New StringReader(Xml)
				Dim xr As XmlReader = XmlReader.Create(sr)
				Deserialize = FlexibleDeserialize(type, xr, knownTypes)
			End Using
		End Function

		Private Shared Sub FlexibleSerialize(ByVal data As Object, ByVal writer As XmlWriter, ByVal serializedType As Type, ByVal knownTypes As Type())

			' Types marked with XmlType go through XmlSerializer, and all other types go through
			' DataContractSerializer.
			Dim type As Type = If(serializedType, data.GetType)
			If Attribute.IsDefined(type, GetType(XmlTypeAttribute)) Then
				Dim serializer As New XmlSerializer(type, knownTypes)
				serializer.Serialize(writer, data)
			Else
				Dim dcs As New DataContractSerializer(type, knownTypes)
				dcs.WriteObject(writer, data)
			End If
		End Sub

		Private Shared Function FlexibleDeserialize(ByVal serializedType As System.Type, ByVal data As XmlReader, ByVal knownTypes As Type()) As Object

			' Types marked with XmlType are read with XmlSerializer, and all other types are read
			' with DataContractSerializer.
			If Not Attribute.IsDefined(serializedType, GetType(XmlTypeAttribute)) Then
				Return New DataContractSerializer(serializedType, knownTypes).ReadObject(data)
			Else
				Dim serializer As New XmlSerializer(serializedType, knownTypes)
				Return serializer.Deserialize(data)
			End If
		End Function

		Public Overrides Function ToString() As String
			Return Xml
		End Function

		''' <summary>
		''' Nothing is the conventional return value for IXmlSerializable.GetSchema.
		''' </summary>
		Public Function GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
			Return Nothing
		End Function

		Public Overridable Sub ReadXml(reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
			If reader Is Nothing Then Throw New ArgumentNullException(NameOf(reader))

			' ReadInnerXml returns the element's child markup as text and moves the reader past
			' the end tag. Trim drops the indentation around that markup.
			Me.Xml = reader.ReadInnerXml.Trim()
		End Sub

		Public Overridable Sub WriteXml(writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
			If writer Is Nothing Then Throw New ArgumentNullException(NameOf(writer))

			' WriteRaw emits the text unescaped, so Xml must be a well-formed fragment. An empty
			' Xml leaves the element without content.
			If Not String.IsNullOrEmpty(Me.Xml) Then writer.WriteRaw(Me.Xml)
		End Sub

	End Class
End Namespace
