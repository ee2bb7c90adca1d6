' Holds IConvertible values and XML-serializes them as the text of one element, joined by commas
' in the invariant culture. For example, 1, 2, 3 is written as "1,2,3". Reading splits the text on
' commas and converts each piece back to T with Convert.ChangeType.
Imports System.Globalization
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace Util

<Serializable>
Public Class CommaSeparatedCollection(Of T As IConvertible)
    Inherits ObjectModel.Collection(Of T)
    Implements IXmlSerializable
    Private Const _separator As Char = ","c


    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal list As IList(Of T))
        MyBase.New(list)
    End Sub

    Public Sub AddRange(ByVal collection As IEnumerable(Of T))
        If collection Is Nothing Then
            Throw New ArgumentNullException("collection")
        End If

        For Each item As T In collection
            Add(item)
        Next
    End Sub

    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends to the existing items. A value that itself contains a comma comes back as several
    ''' items. An empty piece, as in "1,,2", fails conversion for numeric T.
    ''' </summary>
    Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
        If reader Is Nothing Then
            Throw New ArgumentNullException("reader")
        End If

        Dim content As String = reader.ReadElementContentAsString()

        If Not String.IsNullOrEmpty(content) Then
            Dim items() As String = content.Split(_separator)

            For Each item As String In items
                ' Uses the invariant culture, matching WriteXml, so decimal separators survive a
                ' round trip between machines.
                Me.Add(CType(Convert.ChangeType(item, GetType(T), CultureInfo.InvariantCulture), T))
            Next
        End If
    End Sub

    Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
        If writer Is Nothing Then
            Throw New ArgumentNullException("writer")
        End If
        Dim value As StringBuilder = New StringBuilder()

        ' A separator is written only before the second and later items, so there is no trailing
        ' comma. An empty collection writes an empty string, which ReadXml reads back as no items.
        For Each item As IConvertible In Me
            If value.Length > 0 Then
                value.Append(_separator)
            End If
            value.Append(Convert.ToString(item, CultureInfo.InvariantCulture))
        Next
        writer.WriteValue(value.ToString())
    End Sub

End Class
End Namespace
