Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Schema
''' <summary>
''' A part that the file describes itself: its geometry (box, cylinder or prism) and the machinings
''' applied to it. It is imported as a new SolidWorks part.
''' </summary>
<Serializable(),
 DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Part
    Inherits ReferenceableBXFObject
    Implements IImportableAndReferenceable, IMachiningHolder, IMachinable

    ''' <summary>
    ''' XmlSerializer uses this constructor. Geometry stays Nothing until a box, cylinder or prism
    ''' element is read.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(geometry As Geometry)
        Me.Geometry = geometry
    End Sub

    ''' <summary>
    ''' The element name decides which Geometry subclass is created, and the runtime type decides
    ''' which name is written. Only these three subclasses are accepted here.
    ''' </summary>
    <XmlElement("box", GetType(Box))>
    <XmlElement("cylinder", GetType(Cylinder))>
    <XmlElement("prism", GetType(Prism))>
    Public Property Geometry As Geometry

    ''' <summary>
    ''' XmlSerializer's Specified pattern: the machiningGroupLinks element is written only when
    ''' there is at least one link.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningGroupLinksSpecified As Boolean
        Get
            Return MachiningGroupLinks.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Same pattern for the machiningLinks element.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property MachiningLinksSpecified As Boolean
        Get
            Return MachiningLinks.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Get-only collections: when reading, XmlSerializer adds the links to these existing
    ''' instances.
    ''' </summary>
    <XmlArrayItem("machiningGroupLink", IsNullable:=False)>
    <XmlArray("machiningGroupLinks")>
    Public ReadOnly Property MachiningGroupLinks As Collection(Of MachiningGroupLink) = New Collection(Of MachiningGroupLink)

    <XmlArrayItem("machiningLink", IsNullable:=False)>
    <XmlArray("machiningLinks")>
    Public ReadOnly Property MachiningLinks As Collection(Of MachiningLink) = New Collection(Of MachiningLink)

    ''' <summary>
    ''' The explicit IMachiningHolder implementation hands out the same collections, typed as
    ''' IEnumerable so that holder code only enumerates them.
    ''' </summary>
    Private ReadOnly Property IMachiningHolder_MachiningGroupLinks As IEnumerable(Of MachiningGroupLink) Implements IMachiningHolder.MachiningGroupLinks
        Get
            Return MachiningGroupLinks
        End Get
    End Property

    Private ReadOnly Property IMachiningHolder_MachiningLinks As IEnumerable(Of MachiningLink) Implements IMachiningHolder.MachiningLinks
        Get
            Return MachiningLinks
        End Get
    End Property

    ''' <summary>
    ''' Builds the geometry as a new part, applies the machinings and saves it in the import
    ''' directory.
    ''' </summary>
    Public Function Import(ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
        ' A part without geometry cannot be built. Checking here fails before any SolidWorks
        ' document is created.
        If Geometry Is Nothing Then Throw New InvalidOperationException(My.Resources.InvalidExtrusionDepth)
        ' The geometry builds the new SolidWorks document and returns its wrapper.
        Dim wrapper = Geometry.Import(ctx)
        ' Machinings are applied before saving, so the saved file contains them. The cast fails if
        ' the geometry returned a wrapper that does not hold a SolidPart.
        ImportUtils.ApplyAll(ctx, Me, DirectCast(wrapper.Value, SolidPart), Nothing, Me)
        ' Saves under the import directory with the .sldprt extension, using a path that
        ' ImportUtils.CreatePath builds from the context and this part.
        wrapper.SaveTo(ImportUtils.CreatePath(ctx, Me, ".sldprt"))
        Return wrapper
    End Function

    ''' <summary>
    ''' The link refers to this part by its Id and carries the given transformations. The id factory
    ''' is not used here.
    ''' </summary>
    Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
        Return New PartLink(Me.Id, transforms)
    End Function
End Class
End Namespace
