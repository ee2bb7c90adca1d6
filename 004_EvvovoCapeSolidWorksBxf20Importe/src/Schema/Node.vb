' Models a node of the scene tree: its own transformations, child nodes, and links to cabinet
' groups, cabinets, containers, function units and other transformable objects. AddContent sorts
' each incoming link into the collection that matches its runtime type. Import builds an assembly
' through ImportUtils.CreateAssembly, with CreateParts as the callback that yields its components:
' child nodes first, each wrapped in a NodeLink, then every link. When the node has
' transformations, each child is wrapped in a NodeChildLinkWrapper, which joins those
' transformations onto the parent transform before the child computes its own placement.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

#Region "G e n e r a t e d  -  D o  n o t  m o d i f y"
Namespace Schema
  <Serializable>
  <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
  <DesignerCategory("code")>
  <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
  <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
  Public Class Node
    Inherits BxfObject
    Implements IImportable

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private transformationsField As Collection(Of Transformation)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private nodesField As Collection(Of Node)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private cabinetGroupLinksField As Collection(Of CabinetGroupLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private cabinetLinksField As Collection(Of CabinetLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private containerLinksField As Collection(Of ContainerLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private functionUnitLinksField As Collection(Of FunctionUnitLink)

    ''' <summary>
    ''' Fallback collection for any TransformableBXFObjectLink that is not one of the four typed
    ''' link kinds AddContent checks first.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private linksField As Collection(Of TransformableBXFObjectLink)

    ''' <summary>
    ''' Gets the display type name for this model.
    ''' </summary>
    Public ReadOnly Property DisplayTypeName As String Implements IImportable.DisplayTypeName
      Get
        Return My.Resources.BxfTypeNode
      End Get
    End Property

    ''' <summary>
    ''' Gets the id for this model.
    ''' </summary>
    Public ReadOnly Property DisplayId As String Implements IImportable.DisplayId
      Get
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Gets the name for this model.
    ''' </summary>
    Public ReadOnly Property DisplayName As String Implements IImportable.DisplayName
      Get
        Return Nothing
      End Get
    End Property

    Public Sub New()
      MyBase.New()
      Me.TransformationsField = New Collection(Of Transformation)()
      Me.NodesField = New Collection(Of Node)()
      Me.CabinetGroupLinksField = New Collection(Of CabinetGroupLink)()
      Me.CabinetLinksField = New Collection(Of CabinetLink)()
      Me.ContainerLinksField = New Collection(Of ContainerLink)()
      Me.FunctionUnitLinksField = New Collection(Of FunctionUnitLink)()
      Me.LinksField = New Collection(Of TransformableBXFObjectLink)()
    End Sub

    ''' <summary>
    ''' Calling this with no arguments passes an empty array, so the loop simply does nothing; an
    ''' explicit Nothing is skipped by the check. Every link is routed through AddContent, the same
    ''' as a later call would be.
    ''' </summary>
    Public Sub New(ParamArray objects As TransformableBXFObjectLink())
      Me.New()
      If objects IsNot Nothing Then
        For Each o In objects
          AddContent(o)
        Next
      End If
    End Sub

    ''' <summary>
    ''' The type checks run in a fixed order and the first match wins, so a subclass of one of the
    ''' four typed links lands in that type's collection. Child nodes are never added here; they go
    ''' into Nodes directly.
    ''' </summary>
    Public Sub AddContent(link As ITransformableLink)
      If link Is Nothing Then Throw New ArgumentNullException(NameOf(link))
      Dim cabinetGroup = TryCast(link, CabinetGroupLink)
      If cabinetGroup IsNot Nothing Then
        CabinetGroupLinks.Add(cabinetGroup)
        Return
      End If
      Dim cabinet = TryCast(link, CabinetLink)
      If cabinet IsNot Nothing Then
        CabinetLinks.Add(cabinet)
        Return
      End If
      Dim container = TryCast(link, ContainerLink)
      If container IsNot Nothing Then
        ContainerLinks.Add(container)
        Return
      End If

      Dim functionUnit = TryCast(link, FunctionUnitLink)
      If functionUnit IsNot Nothing Then
        FunctionUnitLinks.Add(functionUnit)
        Return
      End If

      ' Anything that is not one of the four typed links must be a TransformableBXFObjectLink,
      ' otherwise CType throws InvalidCastException and nothing is added.
      Links.Add(CType(link, TransformableBXFObjectLink))
    End Sub

    ''' <summary>
    ''' Builds a link to displayObject carrying the given transforms, then sorts it exactly as the
    ''' single-argument overload does. idFactory is passed through without a check.
    ''' </summary>
    Public Sub AddContent(idFactory As IIDFactory, displayObject As ReferenceableBXFObject, ParamArray transforms As Transformation())
      If displayObject Is Nothing Then Throw New ArgumentNullException(NameOf(displayObject))
      AddContent(displayObject.CreateLink(idFactory, transforms))
    End Sub

    ''' <summary>
    ''' CreateParts is not called here; it is handed to CreateAssembly, which decides when to
    ''' enumerate it.
    ''' </summary>
    Public Function [Import](ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
      Return ImportUtils.CreateAssembly(ctx, Me, AddressOf CreateParts)
    End Function

    Private Function GetAllParts() As IEnumerable(Of TransformableBXFObjectLink)
      ' Order is cabinet groups, cabinet links, containers, function units, then generic links.
      ' Child nodes are excluded because CreateParts handles them separately. The sequence is
      ' lazy, so it reflects the collections at enumeration time.
      Return Enumerable.Concat(Of TransformableBXFObjectLink)(CabinetGroupLinks, CabinetLinks).Concat(ContainerLinks).Concat(FunctionUnitLinks).Concat(Links)
    End Function

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property CabinetGroupLinksSpecified() As Boolean
      Get
        ' As with the other Specified properties, returning False keeps an empty collection out of
        ' the serialized node.
        Return Me.CabinetGroupLinks.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property CabinetLinksSpecified() As Boolean
      Get
        Return Me.CabinetLinks.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property ContainerLinksSpecified() As Boolean
      Get
        Return Me.ContainerLinks.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property FunctionUnitLinksSpecified() As Boolean
      Get
        Return Me.FunctionUnitLinks.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property LinksSpecified() As Boolean
      Get
        Return Links.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property NodesSpecified() As Boolean
      Get
        Return Nodes.Count <> 0
      End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public ReadOnly Property TransformationsSpecified() As Boolean
      Get
        Return Me.Transformations.Count <> 0
      End Get
    End Property

    <XmlArrayItem("transformation", IsNullable:=False)>
    <XmlArray("transformations")>
    Public ReadOnly Property Transformations() As Collection(Of Transformation)
      Get
        Return Me.TransformationsField
      End Get
    End Property

    <XmlArrayItem("node", IsNullable:=False)>
    <XmlArray("nodes")>
    Public ReadOnly Property Nodes() As Collection(Of Node)
      Get
        Return Me.NodesField
      End Get
    End Property

    <XmlArrayItem("cabinetGroupLink", IsNullable:=False)>
    <XmlArray("cabinetGroupLinks")>
    Public ReadOnly Property CabinetGroupLinks() As Collection(Of CabinetGroupLink)
      Get
        Return Me.CabinetGroupLinksField
      End Get
    End Property

    <XmlArrayItem("cabinetLink", IsNullable:=False)>
    <XmlArray("cabinetLinks")>
    Public ReadOnly Property CabinetLinks() As Collection(Of CabinetLink)
      Get
        Return Me.CabinetLinksField
      End Get
    End Property

    <XmlArrayItem("containerLink", IsNullable:=False)>
    <XmlArray("containerLinks")>
    Public ReadOnly Property ContainerLinks() As Collection(Of ContainerLink)
      Get
        Return Me.ContainerLinksField
      End Get
    End Property

    <XmlArrayItem("functionUnitLink", IsNullable:=False)>
    <XmlArray("functionUnitLinks")>
    Public ReadOnly Property FunctionUnitLinks() As Collection(Of FunctionUnitLink)
      Get
        Return Me.FunctionUnitLinksField
      End Get
    End Property

    <XmlArrayItem("link", IsNullable:=False)>
    <XmlArray("links")>
    Public ReadOnly Property Links() As Collection(Of TransformableBXFObjectLink)
      Get
        Return Me.LinksField
      End Get
    End Property

    ''' <summary>
    ''' As an iterator, nothing here runs until the caller enumerates the result, and each import
    ''' happens as its item is requested.
    ''' </summary>
    Private Iterator Function CreateParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
      ' Child nodes come first, each wrapped in a NodeLink so the subtree is imported as a
      ' component placed by this node's transformations, as its links are.
      For Each child In Nodes
        Dim childLink As ITransformableReferencingLink = New NodeLink(child)
        ' The wrapper is added only when this node has its own transformations; otherwise the
        ' child's transform is used as is. For example, a node with one translation wraps every
        ' child, so each child's placement starts from the parent transform joined with that
        ' translation.
        If Transformations.Count > 0 Then childLink = New NodeChildLinkWrapper(Me, childLink)
        Dim childNode = ImportUtils.ImportLinked(ctx, childLink, Nothing)
        Yield childNode
      Next

      For Each link In GetAllParts()
        ' Cancellation is checked before each link, and Return ends the sequence; components
        ' already yielded stay with the caller.
        If ctx.IsCanceled Then Return
        Dim l As ITransformableReferencingLink = link
        If Transformations.Count > 0 Then l = New NodeChildLinkWrapper(Me, l)
        Dim importedPart = ImportUtils.ImportLinked(ctx, l, Nothing)
        ' A link whose import returns Nothing produces no component and is skipped.
        If importedPart IsNot Nothing Then
          Yield importedPart
        End If
      Next
    End Function
  End Class
End Namespace
#End Region

Namespace Schema

  ''' <summary>
  ''' Decorator that forwards every member to the inner link except CreateTransform, where it first
  ''' joins the owning node's transformations onto the parent transform. Nesting wrappers lets each
  ''' node level add its own transformations in turn.
  ''' </summary>
  Class NodeChildLinkWrapper
    Implements ITransformableReferencingLink

    ''' <summary>
    ''' Node whose transformations are joined in; only its Transformations collection is read.
    ''' </summary>
    Private ReadOnly _node As Node
    Private ReadOnly _inner As ITransformableReferencingLink

    Public Sub New(node As Node, inner As ITransformableReferencingLink)
      _node = node
      _inner = inner
    End Sub

    Public Function GetImportInstance(ctx As ImportContext) As IComponentInstance Implements ITransformableReferencingLink.GetImportInstance
      Return _inner.GetImportInstance(ctx)
    End Function

    Public Function GetMachiningInstance(ctx As ImportContext) As IMachiningComponent Implements ITransformableReferencingLink.GetMachiningInstance
      Return _inner.GetMachiningInstance(ctx)
    End Function

    Public ReadOnly Property ReferenceId As String Implements ITransformableReferencingLink.ReferenceId
      Get
        Return _inner.ReferenceId
      End Get
    End Property

    Public Function CreateTransform(ctx As ImportContext, Optional parentTransform As Global.SolidWorks.Interop.sldworks.IMathTransform = Nothing) As Global.SolidWorks.Interop.sldworks.IMathTransform Implements ITransformableLink.CreateTransform
      ' The joined transform becomes the parent for the inner link, so the inner link combines its
      ' own transformations on top of the node's rather than replacing them.
      Dim newParentTransform = BxfMathUtils.JoinTransforms(ctx, parentTransform, _node.Transformations)
      Return _inner.CreateTransform(ctx, newParentTransform)
    End Function

    ''' <summary>
    ''' Reports only the inner link's transformations; the node's transformations take effect solely
    ''' through CreateTransform.
    ''' </summary>
    Public ReadOnly Property Transformations As IEnumerable(Of Transformation) Implements ITransformableLink.Transformations
      Get
        Return _inner.Transformations
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Adapter that lets a child Node act both as the link and as the component it points to, so
  ''' ImportUtils.ImportLinked can place a whole subtree like any other link. It has no reference id
  ''' and no machining component.
  ''' </summary>
  Class NodeLink
    Implements IComponentInstance
    Implements ITransformableReferencingLink

    Private ReadOnly _node As Node

    Public Sub New(node As Node)
      _node = node
    End Sub

    Public Function GetImportInstance(ctx As ImportContext) As IComponentInstance Implements ITransformableReferencingLink.GetImportInstance
      ' The link is its own import instance, so ImportOnce and IsImported below are what the
      ' caller sees.
      Return Me
    End Function

    Public Function GetMachiningInstance(ctx As ImportContext) As IMachiningComponent Implements ITransformableReferencingLink.GetMachiningInstance
      Return Nothing
    End Function

    Public ReadOnly Property ReferenceId As String Implements ITransformableReferencingLink.ReferenceId
      Get
        Return Nothing
      End Get
    End Property

    Public Function CreateTransform(ctx As ImportContext, Optional parentTransform As Global.SolidWorks.Interop.sldworks.IMathTransform = Nothing) As Global.SolidWorks.Interop.sldworks.IMathTransform Implements ITransformableLink.CreateTransform
      ' The node's own transformations are applied inside its assembly, to its links, so the
      ' assembly itself is placed by the parent alone.
      Return BxfMathUtils.JoinTransforms(ctx, parentTransform, Nothing)
    End Function

    Public Sub EnsureType(expectedType As Type) Implements IComponentInstance.EnsureType
      ' IsSubclassOf is strict, so expectedType must derive from Node; passing the Node type
      ' itself throws.
      If Not expectedType.IsSubclassOf(GetType(Node)) Then Throw New InvalidOperationException("Invalid target type. This should not happen.")
    End Sub

    Public Function ImportOnce(ctx As ImportContext) As IDocumentWrapper Implements IComponentInstance.ImportOnce
      ' Imports the wrapped node through ImportUtils.Import, which produces the subassembly
      ' document for this subtree.
      Return ImportUtils.Import(ctx, _node)
    End Function

    Public ReadOnly Property [IsImported] As Boolean Implements IComponentInstance.IsImported
      Get
        ' Always False, so each NodeLink reports itself as not yet imported.
        Return False
      End Get
    End Property

    Public ReadOnly Property Transformations As IEnumerable(Of Transformation) Implements ITransformableLink.Transformations
      Get
        ' Exposes the node's transformations even though CreateTransform above does not apply
        ' them; they are applied to the node's links inside its own assembly.
        Return _node.Transformations
      End Get
    End Property
  End Class

End Namespace
