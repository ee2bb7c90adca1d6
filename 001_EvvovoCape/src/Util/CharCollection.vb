' Holds characters and XML-serializes them as the text of a single element, with all characters
' concatenated. For example, 'a', 'b', 'c' is written as "abc" and read back as three items.
' AddRange adds each character in order and allows duplicates.
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Linq

Namespace Util

<Serializable>
Public Class CharCollection
    Inherits ObjectModel.Collection(Of Char)
    Implements IXmlSerializable


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal list As IList(Of Char))
        MyBase.New(list)
    End Sub

    ''' <summary>
    ''' An empty string adds nothing. Nothing throws ArgumentNullException.
    ''' </summary>
    Public Sub AddRange(ByVal items As String)
        If items Is Nothing Then
            Throw New ArgumentNullException("items")
        End If

        AddRange(CType(items.ToCharArray(), IEnumerable(Of Char)))
    End Sub

    Public Sub AddRange(ByVal collection As IEnumerable(Of Char))
        If collection Is Nothing Then
            Throw New ArgumentNullException("collection")
        End If

        For Each item As Char In collection
            Add(item)
        Next
    End Sub

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends to the current contents without clearing them first. An empty element adds nothing.
    ''' ReadElementContentAsString consumes the whole element.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        If reader Is Nothing Then
            Throw New ArgumentNullException("reader")
        End If

        Dim content As String = reader.ReadElementContentAsString()

        If Not String.IsNullOrEmpty(content) Then
            Dim characters() As Char = content.ToCharArray()

            For Each character In characters
                Add(character)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes only the text. The surrounding element is written by the XmlSerializer that calls
    ''' this method.
    ''' </summary>
    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        Dim value As StringBuilder = New StringBuilder()

        For Each character In Me
            value.Append(character)
        Next
        writer.WriteValue(value.ToString())
    End Sub

End Class
End Namespace
