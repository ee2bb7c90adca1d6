' Schema classes for machinings: an abstract Machining base, a MachiningGroup that bundles links
' to machinings, and the concrete Rabbet and Rounding. Import drives them through two
' IMachiningComponent paths: ApplyTo builds geometry on a SolidWorks part, and AddToCollector
' hands the machining to a MachiningGroupBuilder instead. A group resolves each of its links to a
' machining through the context library. It combines the link's transform with the incoming one
' and calls the same method on the child, always with the edge cleared. Orientations are held as
' strings in XML attributes and parsed into Coordinates only when geometry is built.
Imports System.CodeDom.Compiler
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.Drawing
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinigs
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.MachiningUtils
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Schema

#Disable Warning BC42016

    ''' <summary>
    ''' Machining subtypes must be listed here for XmlSerializer to handle them through
    ''' Machining-typed members.
    ''' </summary>
    <Serializable()>
    <XmlInclude(GetType(Chamfer))>
    <XmlInclude(GetType(Rounding))>
    <XmlInclude(GetType(Drilling))>
    <XmlInclude(GetType(Groove))>
    <XmlInclude(GetType(GrooveTemplate))>
    <XmlInclude(GetType(Rabbet))>
    <XmlInclude(GetType(RabbetTemplate))>
    <XmlInclude(GetType(Cut))>
    <XmlInclude(GetType(CutTemplate))>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public MustInherit Class Machining
        Inherits ReferenceableBXFObject
        Implements IMachiningComponent

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private modelKeyField As String

        ''' <summary>
        ''' Edge is optional. Transform is the placement handed down by the caller; MachiningGroup
        ''' passes Nothing for edge and its own composed transform here.
        ''' </summary>
        Public MustOverride Overloads Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform) Implements IMachiningComponent.ApplyTo

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' By default the whole machining is handed to the collector unchanged with its edge and
        ''' transform; subclasses may override this to add pieces differently.
        ''' </summary>
        Public Overridable Sub AddToCollector(ctx As ImportContext,
                                              collector As MachiningGroupBuilder,
                                              edge As BxfEdge?,
                                              transform As IMathTransform) Implements IMachiningComponent.AddToCollector
            collector.Add(ctx, Me, edge, transform)
        End Sub

        ''' <summary>
        ''' The new link gets a fresh ID from the factory and points at this machining's Id. An
        ''' empty Id would give a link that fails when resolved, which is why MachiningGroup.Add
        ''' rejects it.
        ''' </summary>
        Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
            Return New MachiningLink(idFactory.CreateID(), Me.Id, transforms)
        End Function

        <XmlAttribute("modelKey")>
        Public Property ModelKey As String
            Get
                Return Me.modelKeyField
            End Get
            Set(value As String)
                Me.modelKeyField = value
            End Set
        End Property

    End Class

    <Serializable()>
    <XmlInclude(GetType(GridMachining))>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public Class MachiningGroup
        Inherits ReferenceableBXFObject
        Implements IEquatable(Of MachiningGroup)
        Implements IMachiningComponent

        ''' <summary>
        ''' Created in the constructor and exposed read-only, so XmlSerializer fills this same
        ''' collection when reading instead of replacing it.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private machiningLinksField As Collection(Of MachiningLink)

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private modelKeyField As String

        <XmlArrayItem("machiningLink", IsNullable:=False)>
        <XmlArray("machiningLinks")>
        Public ReadOnly Property MachiningLinks As Collection(Of MachiningLink)
            Get
                Return Me.machiningLinksField
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayTypeName As String
            Get
                Return My.Resources.BxfTypeMachiningGroup
            End Get
        End Property

        Public Sub New()
            machiningLinksField = New Collection(Of MachiningLink)()
        End Sub

        ''' <summary>
        ''' Links to the machining rather than embedding it; Machining.CreateLink returns a
        ''' MachiningLink, so the result fits the typed collection.
        ''' </summary>
        Public Sub Add(idFactory As IIDFactory, machining As Machining, ParamArray transforms As Transformation())
            If machining Is Nothing Then Throw New ArgumentNullException(NameOf(machining))
            ' An empty Id is rejected here because the stored link would reference nothing and
            ' only fail later at import in GetMachiningInstance.
            If String.IsNullOrEmpty(machining.Id) Then
                Throw New ArgumentException(My.Resources.MachiningHasNoId, NameOf(machining))
            End If

            Me.MachiningLinks.Add(machining.CreateLink(idFactory, transforms))
        End Sub

        Public Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform) Implements IMachiningComponent.ApplyTo
            ' Groups have no edge semantics: the edge is reported as a warning and dropped, and
            ' import continues with every child receiving Nothing.
            If edge.HasValue Then
                ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Warning,
                                       String.Format("Edge definition found for machining group '{0}'. It will be ignored.", Me.DisplayName))
            End If

            ' Goes through EnumerateMachiningLinks rather than the collection directly, so a
            ' subclass that overrides it changes which children get applied.
            For Each l As MachiningLink In EnumerateMachiningLinks(ctx)
                ' Cancellation is checked before each child; children already applied stay on the
                ' part.
                If ctx.IsCanceled Then Return
                Dim t As IMathTransform = l.CreateTransform(ctx, transform)
                l.GetMachiningInstance(ctx).ApplyTo(ctx, target, part, Nothing, t)
                ' The per-link transform is released right after its child uses it. The incoming
                ' transform is not released here, so the caller keeps ownership of it.
                If t IsNot Nothing Then Runtime.InteropServices.Marshal.ReleaseComObject(t)
            Next
        End Sub

        Public Sub AddToCollector(ctx As ImportContext,
                                  collector As MachiningGroupBuilder,
                                  edge As BxfEdge?,
                                  transform As IMathTransform) Implements IMachiningComponent.AddToCollector
            If edge.HasValue Then
                ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Warning,
                                       String.Format("Edge definition found for machining group '{0}'. It will be ignored.", Me.DisplayName))
            End If

            For Each l As MachiningLink In EnumerateMachiningLinks(ctx)
                If ctx.IsCanceled Then Return
                Dim t As IMathTransform = l.CreateTransform(ctx, transform)
                ' Unlike ApplyTo, this loop does not release t; it is handed on to the child's
                ' AddToCollector, which receives it along with the collector.
                l.GetMachiningInstance(ctx).AddToCollector(ctx, collector, Nothing, t)
            Next
        End Sub

        ''' <summary>
        ''' Hook for subclasses; the base returns the stored links in their serialized order.
        ''' </summary>
        Public Overridable Function EnumerateMachiningLinks(ctx As ImportContext) As IEnumerable(Of MachiningLink)
            Return Me.MachiningLinks
        End Function

        ''' <summary>
        ''' Lazy iterator: the predicate filters the links first, and each surviving link is
        ''' resolved against the library only when the caller advances the enumeration.
        ''' </summary>
        Public Overridable Iterator Function EnumerateMachinings(ctx As ImportContext, predicate As Func(Of IMachiningLink, Boolean)) As IEnumerable(Of IMachiningComponent)
            For Each l In Me.EnumerateMachiningLinks(ctx).Where(predicate)
                Yield l.GetMachiningInstance(ctx)
            Next

        End Function

        Public Overridable Function EnumerateMachinings(ctx As ImportContext) As IEnumerable(Of IMachiningComponent)
            Return EnumerateMachinings(ctx, AddressOf EnumerableUtils.ToTrue(Of IMachiningLink))
        End Function

        ''' <summary>
        ''' Anything that is not a MachiningGroup, including Nothing, compares unequal before the
        ''' typed overload is reached.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean

            If TypeOf obj Is MachiningGroup Then
                Return Me.Equals(DirectCast(obj, MachiningGroup))
            End If

            Return False

        End Function

        Public Overloads Function Equals(other As MachiningGroup) As Boolean Implements IEquatable(Of MachiningGroup).Equals
            ' The typed comparison defers wholly to the base class's Equals.
            Return MyBase.Equals(other)
        End Function

        Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
            ' Groups produce MachiningGroupLink, not MachiningLink, so links to groups and links
            ' to single machinings stay distinguishable.
            Return New MachiningGroupLink(idFactory.CreateID(), Me.Id, transforms)
        End Function

        <XmlAttribute("modelKey")>
        Public Property ModelKey As String
            Get
                Return Me.modelKeyField
            End Get
            Set(value As String)
                Me.modelKeyField = value
            End Set
        End Property

    End Class

    <Serializable()>
    <XmlInclude(GetType(RabbetTemplate))>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public Class Rabbet
        Inherits Machining

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private radiusField As Double

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private depthField As Double

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private lengthField As Double

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private depthOrientationField As String

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private lengthOrientationField As String

        ''' <summary>
        ''' Coordinates are stored as text through ToString; GetCutOrientation and
        ''' GetLengthOrientation turn them back into Coordinates with Coordinates.Parse.
        ''' </summary>
        Public Sub New(r As Double, d As Double, l As Double, orientD As Coordinates, orientW As Coordinates)
            Me.New(r, d, l, orientD.ToString(), orientW.ToString())
        End Sub

        ''' <summary>
        ''' This constructor does not chain to the parameterless one, so the infinite length and the
        ''' "0 0 -1" default are not applied; all five values come from the arguments.
        ''' </summary>
        Protected Sub New(r As Double, d As Double, l As Double, orientD As String, orientW As String)
            Me.Radius = r
            Me.Depth = d
            Me.Length = l
            Me.DepthOrientation = orientD
            Me.LengthOrientation = orientW

        End Sub

        Public Overrides ReadOnly Property DisplayTypeName As String
            Get
                Return My.Resources.BxfTypeRabbet
            End Get
        End Property

        ''' <summary>
        ''' Parses DepthOrientation on every call; nothing is cached, so later property changes take
        ''' effect.
        ''' </summary>
        Public Function GetCutOrientation() As Coordinates
            Return Coordinates.Parse(Me.DepthOrientation)
        End Function

        Public Function GetLengthOrientation() As Coordinates
            Return Coordinates.Parse(Me.LengthOrientation)
        End Function

        Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
            ' A rabbet is built as a groove: base points come from the length direction, cut
            ' direction, length and radius under the transform. The groove is then cut along the
            ' cut direction to Depth.
            Dim basePoints = GrooveUtils.CalculateBasePoints(ctx, transform, Me.GetLengthOrientation(), Me.GetCutOrientation(), Me.Length, Me.Radius)
            GrooveUtils.CreateGroove(ctx, part, transform, basePoints, Me.GetCutOrientation(), Me.Depth)
            ' Both base points are released once CreateGroove has used them; basePoints is not
            ' used after this.
            Runtime.InteropServices.Marshal.ReleaseComObject(basePoints.Item1)
            Runtime.InteropServices.Marshal.ReleaseComObject(basePoints.Item2)

        End Sub

        ''' <summary>
        ''' These defaults match the DefaultValue attributes. An unchanged rabbet therefore writes
        ''' no length or depthOrientation attribute, and a document without them reads back as
        ''' infinite length pointing to "0 0 -1".
        ''' </summary>
        Public Sub New()
            Me.lengthField = Double.PositiveInfinity
            Me.depthOrientationField = "0 0 -1"
        End Sub

        <XmlAttribute("radius")>
        Public Property Radius As Double
            Get
                Return Me.radiusField
            End Get
            Set(value As Double)
                Me.radiusField = value
            End Set
        End Property

        <XmlAttribute("depth")>
        Public Property Depth As Double
            Get
                Return Me.depthField
            End Get
            Set(value As Double)
                Me.depthField = value
            End Set
        End Property

        <XmlAttribute("length")>
        <System.ComponentModel.DefaultValue(Double.PositiveInfinity)>
        Public Property Length As Double
            Get
                Return Me.lengthField
            End Get
            Set(value As Double)
                Me.lengthField = value
            End Set
        End Property

        <XmlAttribute("depthOrientation")>
        <System.ComponentModel.DefaultValue("0 0 -1")>
        Public Property DepthOrientation As String
            Get
                Return Me.depthOrientationField
            End Get
            Set(value As String)
                Me.depthOrientationField = value
            End Set
        End Property

        ''' <summary>
        ''' No default, so this is Nothing unless the document or a constructor sets it.
        ''' </summary>
        <XmlAttribute("lengthOrientation")>
        Public Property LengthOrientation As String
            Get
                Return Me.lengthOrientationField
            End Get
            Set(value As String)
                Me.lengthOrientationField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Besides the Machining contract, Rounding exposes its geometry through IEdgeMachining so
    ''' edge-finding code can use it.
    ''' </summary>
    <Serializable()>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public Class Rounding
        Inherits Machining
        Implements IEdgeMachining

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private radiusField As Double

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private lengthField As Double

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private lengthOrientationField As String

        Public Overrides ReadOnly Property DisplayTypeName As String
            Get
                Return My.Resources.BxfTypeRounding
            End Get
        End Property

        Public Function GetOrientation() As Coordinates
            Return Coordinates.Parse(Me.LengthOrientation)
        End Function

        ''' <summary>
        ''' Finds the edges to round, using the optional edge and this object's IEdgeMachining
        ''' values, then fillets them on the part.
        ''' </summary>
        Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)

            Dim sweptEdges = FindEdges(ctx, target, part, edge, Me, transform)

            ' Radius is in BXF units and is converted with the context's UnitTranslator before
            ' SolidWorks receives it.
            part.CreateFillet(sweptEdges, ctx.UnitTranslator.TranslateToSwx(Me.Radius), True)

        End Sub

        ''' <summary>
        ''' Private explicit implementations, reachable only through IEdgeMachining. The distance is
        ''' Length, which is infinite unless the document gives a length.
        ''' </summary>
        Private ReadOnly Property EdgeDistance As Double Implements IEdgeMachining.EdgeDistance
            Get
                Return Me.Length
            End Get
        End Property

        ''' <summary>
        ''' A rounding always starts at the zero point of its edge; only its extent and direction
        ''' vary.
        ''' </summary>
        Private ReadOnly Property EdgeStartPoint As Coordinates Implements IEdgeMachining.EdgeStartPoint
            Get
                Return Coordinates.Zero
            End Get
        End Property

        Private Function GetEdgeOrientation() As Coordinates Implements IEdgeMachining.GetEdgeOrientation
            Return Me.GetOrientation()
        End Function

        ''' <summary>
        ''' Matches the DefaultValue attribute on Length, so an infinite rounding is written without
        ''' a length attribute and read back as infinite.
        ''' </summary>
        Public Sub New()
            Me.lengthField = Double.PositiveInfinity
        End Sub

        <XmlAttribute("radius")>
        Public Property Radius As Double
            Get
                Return Me.radiusField
            End Get
            Set(value As Double)
                Me.radiusField = value
            End Set
        End Property

        <XmlAttribute("length")>
        <System.ComponentModel.DefaultValue(Double.PositiveInfinity)>
        Public Property Length As Double
            Get
                Return Me.lengthField
            End Get
            Set(value As Double)
                Me.lengthField = value
            End Set
        End Property

        <XmlAttribute("lengthOrientation")>
        Public Property LengthOrientation As String
            Get
                Return Me.lengthOrientationField
            End Get
            Set(value As String)
                Me.lengthOrientationField = value
            End Set
        End Property

    End Class
End Namespace
