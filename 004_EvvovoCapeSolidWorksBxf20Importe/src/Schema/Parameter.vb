' Named value pair, written as a parameter element with the name as an attribute and the value as
' a child element. The debugger shows it as name = value without quotes.
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 DebuggerDisplay("{Name,nq} = {Value,nq}"),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Parameter

    ''' <summary>
    ''' Typed as Object, so the serializer records the runtime type with xsi:type and accepts only
    ''' types it can serialize.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private valueField As Object

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private nameField As String

    Sub New()
    End Sub

    ''' <summary>
    ''' Assigns through the properties, so Name and Value behave the same as when set after
    ''' construction.
    ''' </summary>
    Sub New(name As String, value As Object)
        Me.Name = name
        Me.Value = value
    End Sub

    <XmlElement("value")>
    Public Property Value As Object
        Get
            Return Me.valueField
        End Get
        Set(value As Object)
            Me.valueField = value
        End Set
    End Property

    <XmlAttribute("name")>
    Public Property Name As String
        Get
            Return Me.nameField
        End Get
        Set(value As String)
            Me.nameField = value
        End Set
    End Property
End Class
End Namespace
