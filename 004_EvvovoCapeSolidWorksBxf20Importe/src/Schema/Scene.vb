' Scene root that holds a list of nodes and a list of parameters, each written as a wrapped array.
' Both lists are created in the constructor and exposed read-only, so the deserializer fills them
' in place. The two Specified properties make the serializer omit a wrapper element when its list
' is empty.
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization

Namespace Schema
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Scene

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private nodesField As Collection(Of Node)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private parametersField As Collection(Of Parameter)

    ''' <summary>
    ''' Both collections must exist before reading XML, because the read-only properties give the
    ''' serializer no setter to assign new ones.
    ''' </summary>
    Sub New()
        Me.nodesField = New Collection(Of Node)
        Me.parametersField = New Collection(Of Parameter)
    End Sub

    <DebuggerBrowsable(DebuggerBrowsableState.Never),
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property ParametersSpecified As Boolean
        Get
            Return Me.Parameters.Count <> 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never),
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property NodesSpecified As Boolean
        Get
            ' For example, a scene with no nodes writes no nodes element at all, rather than an
            ' empty one.
            Return Me.Nodes.Count <> 0
        End Get
    End Property

    ''' <summary>
    ''' With IsNullable False, items are written as plain node elements with no xsi:nil form.
    ''' </summary>
    <XmlArrayItem("node", IsNullable:=False),
     XmlArray("nodes")>
    Public ReadOnly Property Nodes As Collection(Of Node)
        Get
            Return Me.nodesField
        End Get
    End Property

    <XmlArrayItem("parameter", IsNullable:=False),
     XmlArray("parameters")>
    Public ReadOnly Property Parameters As Collection(Of Parameter)
        Get
            Return Me.parametersField
        End Get
    End Property
End Class
End Namespace
