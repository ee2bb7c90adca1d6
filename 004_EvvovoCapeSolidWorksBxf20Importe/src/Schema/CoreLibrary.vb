Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components

Namespace Schema
''' <summary>
''' The library that a BXF file and a snippet share: components, machinings and machining groups.
''' </summary>
<Serializable(),
 XmlInclude(GetType(Library)),
 DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class CoreLibrary

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor. The three collections start out
    ''' empty through their initializers, never Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The items that can be imported and linked to.
    ''' </summary>
    Public Overridable Function GetAllImportableComponents() As IEnumerable(Of IImportableAndReferenceable)
        ' Returns the live Components collection, not a copy, seen through the interface.
        Return Components
    End Function

    ''' <summary>
    ''' XmlSerializer's Specified pattern: the components element is written only when this is True,
    ''' so an empty library writes no empty components element. EditorBrowsable only hides the
    ''' property from IntelliSense.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property ComponentsSpecified As Boolean
        Get
            Return Components.Count > 0
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningsSpecified As Boolean
        Get
            ' Same pattern as ComponentsSpecified: no machinings element is written while the
            ' collection is empty.
            Return Machinings.Count > 0
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningGroupsSpecified As Boolean
        Get
            ' Same pattern again, for the machiningGroups element.
            Return MachiningGroups.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Get-only collection: when reading, XmlSerializer adds the parsed items to this existing
    ''' instance instead of assigning a new one.
    ''' </summary>
    <XmlArrayItem("component", IsNullable:=False)>
    <XmlArray("components")>
    Public ReadOnly Property Components As Collection(Of Component) = New Collection(Of Component)

    ''' <summary>
    ''' Each element name selects the subclass to create, and each subclass selects the name to
    ''' write. A Machining subclass that is not listed here cannot be serialized into this array.
    ''' The three template entries live in the snippet namespace, so snippet files can carry
    ''' formula-based machinings in the same list.
    ''' </summary>
    <XmlArrayItem("drilling", GetType(Drilling), IsNullable:=False)>
    <XmlArrayItem("groove", GetType(Groove), IsNullable:=False)>
    <XmlArrayItem("rabbet", GetType(Rabbet), IsNullable:=False)>
    <XmlArrayItem("cut", GetType(Cut), IsNullable:=False)>
    <XmlArrayItem("chamfer", GetType(Chamfer), IsNullable:=False)>
    <XmlArrayItem("rounding", GetType(Rounding), IsNullable:=False)>
    <XmlArrayItem("inheritedMachining", GetType(InheritedMachining), IsNullable:=False)>
    <XmlArrayItem("grooveTemplate", GetType(GrooveTemplate), [Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=False)>
    <XmlArrayItem("rabbetTemplate", GetType(RabbetTemplate), [Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=False)>
    <XmlArrayItem("cutTemplate", GetType(CutTemplate), [Namespace]:="http://www.evvovo.com/bxf2/bxf2snp", IsNullable:=False)>
    <XmlArray("machinings")>
    Public ReadOnly Property Machinings As Collection(Of Machining) = New Collection(Of Machining)

    ''' <summary>
    ''' Plain machining groups and grid machinings share one array, told apart by their element
    ''' name.
    ''' </summary>
    <XmlArrayItem("machiningGroup", GetType(MachiningGroup), IsNullable:=False)>
    <XmlArrayItem("gridMachining", GetType(GridMachining), IsNullable:=False)>
    <XmlArray("machiningGroups")>
    Public ReadOnly Property MachiningGroups As Collection(Of MachiningGroup) = New Collection(Of MachiningGroup)
End Class
End Namespace
