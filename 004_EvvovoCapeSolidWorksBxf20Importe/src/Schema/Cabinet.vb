' Cabinet that can appear in a scene and be referenced by links. It holds three ordered link
' collections (parts, function units and containers) plus a model key attribute. Import builds an
' assembly whose components come from resolving each link in turn, all parts first, then function
' units, then containers. The *Specified properties follow the XmlSerializer convention: an empty
' or missing collection produces no element at all.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Res = Evvovo.Cape.SolidWorks.Bxf20.Importer.My.Resources.Resources

Namespace Schema
  <Serializable()> _
  <AllowedInScene()> _
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
  <DesignerCategory("code")> _
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")> _
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
  Partial Public Class Cabinet
    Inherits ReferenceableBXFObject
    Implements IImportableAndReferenceable

    ''' <summary>
    ''' These collections are created in the constructor and exposed read-only, so XmlSerializer
    ''' adds deserialized items into the existing instances.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private partLinksField As Collection(Of PartLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private functionUnitLinksField As Collection(Of FunctionUnitLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private containerLinksField As Collection(Of ContainerLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)> _
    Private modelKeyField As String

    ''' <summary>
    ''' The collections must exist before the *Specified properties are read, because those
    ''' properties call Count without a null check.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      Me.partLinksField = New Collection(Of PartLink)()
      Me.functionUnitLinksField = New Collection(Of FunctionUnitLink)()
      Me.containerLinksField = New Collection(Of ContainerLink)()
    End Sub

    Public Overrides ReadOnly Property DisplayTypeName As String
      Get
        Return Res.BxfTypeCabinet
      End Get
    End Property

    ''' <summary>
    ''' Passes itself as the IImportable to describe the assembly, and CreateParts as the source of
    ''' its components.
    ''' </summary>
    Public Function Import(ctx As ImportContext) As IDocumentWrapper _
      Implements IImportable.Import
      Return ImportUtils.CreateAssembly(ctx, DirectCast(Me, IImportable), AddressOf Me.CreateParts)
    End Function

    ''' <summary>
    ''' Nothing is imported until the concatenated sequence is enumerated. Cancellation is then
    ''' checked before each link across all three groups.
    ''' </summary>
    Private Function CreateParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
      Return EnumerableUtils.Concat(ImportLinked(ctx, Me.PartLinks, GetType(Part)),
          ImportLinked(ctx, Me.FunctionUnitLinks, GetType(FunctionUnit)),
          ImportLinked(ctx, Me.ContainerLinks, GetType(Container)))
    End Function

    ''' <summary>
    ''' The link carries only this cabinet's Id and the given transforms; idFactory is not used.
    ''' </summary>
    Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
      Return New CabinetLink(Me.Id, transforms)
    End Function

    <DebuggerBrowsable(DebuggerBrowsableState.Never), EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property ParametersSpecified() As Boolean
      Get
        ' Treats both a Nothing and an empty Parameters collection as absent, so no parameters
        ' element is written.
        Return Not (Me.Parameters Is Nothing OrElse Me.Parameters.Count = 0)
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never), EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property PartLinksSpecified() As Boolean
      Get
        ' An empty collection makes this False, so the partLinks wrapper element is omitted; the
        ' next two properties do the same for their collections.
        Return Not (Me.PartLinks.Count = 0)
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never), EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property FunctionUnitLinksSpecified() As Boolean
      Get
        Return Not (Me.FunctionUnitLinks.Count = 0)
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never), EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property ContainerLinksSpecified() As Boolean
      Get
        Return Not (Me.ContainerLinks.Count = 0)
      End Get
    End Property

    <XmlArrayItem("partLink", IsNullable:=False), XmlArray("partLinks")> _
    Public ReadOnly Property PartLinks() As Collection(Of PartLink)
      Get
        Return Me.partLinksField
      End Get
    End Property

    <XmlArrayItem("functionUnitLink", IsNullable:=False), XmlArray("functionUnitLinks")> _
    Public ReadOnly Property FunctionUnitLinks() As Collection(Of FunctionUnitLink)
      Get
        Return Me.functionUnitLinksField
      End Get
    End Property

    <XmlArrayItem("containerLink", IsNullable:=False), XmlArray("containerLinks")> _
    Public ReadOnly Property ContainerLinks() As Collection(Of ContainerLink)
      Get
        Return Me.containerLinksField
      End Get
    End Property

    <XmlAttribute("modelKey")> _
    Public Property ModelKey() As String
      Get
        Return Me.modelKeyField
      End Get
      Set(ByVal value As String)
        Me.modelKeyField = value
      End Set
    End Property

#Region " Helper Methods "

    ''' <summary>
    ''' Accepts each typed link collection through IEnumerable covariance. A Nothing collection
    ''' yields nothing, and the loop stops on cancellation.
    ''' </summary>
    Private Shared Iterator Function ImportLinked(ctx As ImportContext, links As IEnumerable(Of TransformableBXFObjectLink), targetType As Type) As IEnumerable(Of ImportedComponentInstance)
      If links Is Nothing Then
        Exit Function
      End If
      For Each link In links
        If ctx.IsCanceled Then Exit For

        Dim tmp = ImportUtils.ImportLinked(ctx, link, targetType)
        ' Links that ImportUtils cannot resolve to a component come back as Nothing and are
        ' skipped, not yielded.
        If tmp Is Nothing Then Continue For

        Yield tmp
      Next
    End Function

#End Region

  End Class
End Namespace
