' Root snippet element that pairs a SnippetHead with a CoreLibrary. Realize converts it into a
' concrete Bxf document. It realizes the head and turns the library into a real Library through
' SnippetUtils, passing the same resolver and variant to both.
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Snippet

Namespace Schema
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType("snippet", AnonymousType:=True, [Namespace]:="http://www.evvovo.com/bxf2/bxf2snp"),
 XmlRoot("snippet", [Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=False)>
Public Class Snippet
    Implements ITemplate(Of Bxf)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private headField As SnippetHead

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private libraryField As CoreLibrary

    ''' <summary>
    ''' These defaults stay in place when the XML lacks a head or library element, so Realize still
    ''' has objects to work on.
    ''' </summary>
    Public Sub New()
        Me.Head = New SnippetHead()
        Me.Library = New CoreLibrary()
    End Sub

    ''' <summary>
    ''' Export form: SnippetHead(unit) fills in culture, date, author and both versions, and the
    ''' library starts empty.
    ''' </summary>
    Public Sub New(unit As Unit)
        Me.New(New SnippetHead(unit), New CoreLibrary())
    End Sub

    Public Sub New(head As SnippetHead, library As CoreLibrary)
        Me.Head = head
        Me.Library = library
    End Sub

    Public Function Realize(solver As IFunctionResolver, [variant] As String) As Bxf Implements ITemplate(Of Bxf).Realize
        ' The head is realized before the library, and each gets the same solver and variant.
        Dim realHead As Head = Me.Head.Realize(solver, [variant])
        Dim realLibrary As Library = SnippetUtils.ToRealLibrary(Me.Library, solver, [variant])
        Return New Bxf(realHead, realLibrary)
    End Function

    <XmlElement("head")>
    Public Property Head As SnippetHead
        Get
            Return Me.headField
        End Get
        Set(value As SnippetHead)
            Me.headField = value
        End Set
    End Property

    <XmlElement("library")>
    Public Property Library As CoreLibrary
        Get
            Return Me.libraryField
        End Get
        Set(value As CoreLibrary)
            Me.libraryField = value
        End Set
    End Property
End Class
End Namespace
