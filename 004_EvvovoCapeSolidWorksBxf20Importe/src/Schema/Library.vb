' Holds a library's cabinet groups, cabinets, containers, parts, function units and articles as
' XML-serialized collections layered on the base library. The constructor creates every
' collection, and no other code assigns the fields, so the read-only properties never return
' Nothing. XmlSerializer fills these collections in place when reading, because it adds items to a
' collection exposed by a getter. Each Specified property lets the serializer omit an empty
' collection, and GetAllImportableComponents merges the importable entries into one sequence.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

#Region "G e n e r a t e d  -  D o  n o t  m o d i f y"
Namespace Schema
  <Serializable>
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
  <DesignerCategory("code")>
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
  Public Class Library
    Inherits CoreLibrary

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private cabinetGroupsField As Collection(Of CabinetGroup)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private cabinetsField As Collection(Of Cabinet)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private containersField As Collection(Of Container)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private partsField As Collection(Of Part)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private functionUnitsField As Collection(Of FunctionUnit)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private articlesField As Collection(Of Article)

    ''' <summary>
    ''' Every collection must exist before deserialization runs, because the properties have no
    ''' setter and the serializer can only add to what the getter returns.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.CabinetGroupsField = New Collection(Of CabinetGroup)()
      Me.CabinetsField = New Collection(Of Cabinet)()
      Me.ContainersField = New Collection(Of Container)()
      Me.PartsField = New Collection(Of Part)()
      Me.FunctionUnitsField = New Collection(Of FunctionUnit)()
      Me.ArticlesField = New Collection(Of Article)()
    End Sub

    ''' <summary>
    ''' Yields the base library's components first, then cabinet groups, cabinets, function units,
    ''' parts and containers in that order; articles are not part of the sequence. Concat is
    ''' deferred, so the collections are read only when the result is enumerated, and items added
    ''' after this call still appear.
    ''' </summary>
    Public Overrides Function GetAllImportableComponents() As System.Collections.Generic.IEnumerable(Of IImportableAndReferenceable)
      Return MyBase.GetAllImportableComponents().
        Concat(CabinetGroups).
        Concat(Cabinets).
        Concat(FunctionUnits).
        Concat(Parts).
        Concat(Containers)
    End Function

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property ArticlesSpecified() As Boolean
      Get
        ' XmlSerializer reads a Boolean property named after a member with Specified appended to
        ' decide whether to write that member, so an empty articles list produces no articles
        ' element. Having no setter, it has no effect when reading.
        Return (Me.Articles.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property CabinetGroupsSpecified() As Boolean
      Get
        ' Same rule as ArticlesSpecified: with zero cabinet groups the cabinetGroups element is
        ' left out of the output.
        Return (Me.CabinetGroups.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property CabinetsSpecified() As Boolean
      Get
        Return (Me.Cabinets.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property FunctionUnitsSpecified() As Boolean
      Get
        Return (Me.FunctionUnits.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property PartsSpecified() As Boolean
      Get
        Return (Me.Parts.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Public ReadOnly Property ContainersSpecified() As Boolean
      Get
        ' Count is safe to read here because the constructor always creates the collection.
        Return (Me.Containers.Count > 0)
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("cabinetGroup", IsNullable:=False)>
    <XmlArrayAttribute("cabinetGroups")>
    Public ReadOnly Property CabinetGroups() As Collection(Of CabinetGroup)
      Get
        Return Me.CabinetGroupsField
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("cabinet", IsNullable:=False)>
    <XmlArrayAttribute("cabinets")>
    Public ReadOnly Property Cabinets() As Collection(Of Cabinet)
      Get
        Return Me.CabinetsField
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("container", IsNullable:=False)>
    <XmlArrayAttribute("containers")>
    Public ReadOnly Property Containers() As Collection(Of Container)
      Get
        Return Me.ContainersField
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("part", IsNullable:=False)>
    <XmlArrayAttribute("parts")>
    Public ReadOnly Property Parts() As Collection(Of Part)
      Get
        Return Me.PartsField
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("functionUnit", IsNullable:=False)>
    <XmlArrayAttribute("functionUnits")>
    Public ReadOnly Property FunctionUnits() As Collection(Of FunctionUnit)
      Get
        Return Me.FunctionUnitsField
      End Get
    End Property

    '''<remarks/>
    <XmlArrayItemAttribute("article", IsNullable:=False)>
    <XmlArrayAttribute("articles")>
    Public ReadOnly Property Articles() As Collection(Of Article)
      Get
        Return Me.ArticlesField
      End Get
    End Property

  End Class
End Namespace
#End Region
