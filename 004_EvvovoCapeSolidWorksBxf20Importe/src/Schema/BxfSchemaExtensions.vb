' Defines the two abstract bases that the BXF XML schema classes build on: objects that carry an
' XML ID and can make links to themselves, and links that point back at such objects through an
' IDREF attribute. The XmlInclude lists on both bases let XmlSerializer write and read the derived
' element types wherever a member is typed as the base. Each derived object supplies CreateLink,
' which is given an ID factory and optional transformations. During import, a link resolves its
' target by looking up ReferenceId in the import context's library, either as a component or as a
' machining.
Imports System.CodeDom.Compiler
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Schema

    ''' <summary>
    ''' XmlSerializer only recognises derived types named here when a member is declared as this
    ''' base, so a new referenceable subclass must be added to this list to round-trip.
    ''' </summary>
    <Serializable()>
    <DebuggerDisplay("{DisplayName,nq} (#{id,nq})")>
    <XmlInclude(GetType(Machining))>
    <XmlInclude(GetType(Chamfer))>
    <XmlInclude(GetType(Rounding))>
    <XmlInclude(GetType(Drilling))>
    <XmlInclude(GetType(Groove))>
    <XmlInclude(GetType(GrooveTemplate))>
    <XmlInclude(GetType(Rabbet))>
    <XmlInclude(GetType(RabbetTemplate))>
    <XmlInclude(GetType(Cut))>
    <XmlInclude(GetType(CutTemplate))>
    <XmlInclude(GetType(MachiningGroup))>
    <XmlInclude(GetType(GridMachining))>
    <XmlInclude(GetType(Component))>
    <XmlInclude(GetType(Article))>
    <XmlInclude(GetType(Part))>
    <XmlInclude(GetType(FunctionUnit))>
    <XmlInclude(GetType(Container))>
    <XmlInclude(GetType(Cabinet))>
    <XmlInclude(GetType(CabinetGroup))>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public MustInherit Class ReferenceableBXFObject
        Inherits BxfObject
        Implements IReferenceable, IDescribable

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private idField As String

        ''' <summary>
        ''' Each subclass picks its own link type; the factory supplies the new link's own ID, and
        ''' the transformations are handed to the link.
        ''' </summary>
        Public MustOverride Function CreateLink(idFactory As IIDFactory, ParamArray transforms As Transformation()) As ITransformableReferencingLink Implements IReferenceable.CreateLink

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' Private explicit implementation, so code that reaches the object through IReferenceable
        ''' reads and writes the same Id as the public property, with no second copy.
        ''' </summary>
        Private Property IReferenceable_Id As String Implements IReferenceable.Id
            Get
                Return Me.Id
            End Get
            Set(value As String)
                Me.Id = value
            End Set
        End Property

        ''' <summary>
        ''' Falls back to Id and may be Nothing until Id is set; ToString and the DebuggerDisplay
        ''' attribute both use it, so an override changes both.
        ''' </summary>
        Public Overridable ReadOnly Property DisplayName As String Implements IDescribable.DisplayName
            Get
                Return Me.Id
            End Get
        End Property

        Public ReadOnly Property DisplayId As String Implements IDescribable.DisplayId
            Get
                Return Me.Id
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the runtime class name, for example "Rounding" for a Rounding instance;
        ''' subclasses replace it with a resource string.
        ''' </summary>
        Public Overridable ReadOnly Property DisplayTypeName As String Implements IDescribable.DisplayTypeName
            Get
                Return Me.GetType().Name
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.DisplayName
        End Function

        ''' <summary>
        ''' Typed as an XML ID, which is the value that BXFObjectLink.ReferenceId, typed IDREF,
        ''' refers to.
        ''' </summary>
        <XmlAttribute("id", DataType:="ID")>
        Public Property Id As String
            Get
                Return Me.idField
            End Get
            Set(value As String)
                Me.idField = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Same rule as for ReferenceableBXFObject: link subtypes must be listed here to serialize
    ''' through base-typed members.
    ''' </summary>
    <Serializable()>
    <DebuggerDisplay("{refId,nq}")>
    <XmlInclude(GetType(TransformableBXFObjectLink))>
    <XmlInclude(GetType(ComponentLink))>
    <XmlInclude(GetType(ContainerLink))>
    <XmlInclude(GetType(FunctionUnitLink))>
    <XmlInclude(GetType(PartLink))>
    <XmlInclude(GetType(CabinetLink))>
    <XmlInclude(GetType(CabinetGroupLink))>
    <XmlInclude(GetType(ReferenceableBXFObjectLink))>
    <XmlInclude(GetType(TransformableReferenceableBXFObjectLink))>
    <XmlInclude(GetType(MachiningLink))>
    <XmlInclude(GetType(MachiningVariantLink))>
    <XmlInclude(GetType(MachiningGroupLink))>
    <XmlInclude(GetType(MachiningGroupVariantLink))>
    <XmlInclude(GetType(MachiningGroupLinkReference))>
    <XmlInclude(GetType(MachiningLinkReference))>
    <XmlInclude(GetType(ArticleLink))>
    <GeneratedCode("xsdplus", "7.0.0.0")>
    <System.ComponentModel.DesignerCategory("code")>
    <XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
    <XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
    Public MustInherit Class BXFObjectLink
        Inherits BxfObject
        Implements IReferencingLink

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private referenceIdField As String

        ''' <summary>
        ''' Gets a Log4Net logger instance for this class.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private Shared ReadOnly _log As log4net.ILog = Evvovo.Cape.Util.CapeLog.GetLogger(GetType(BXFObjectLink))

        ''' <summary>
        ''' Gets or sets the reference ID used to reference process objects like materials, machinings...
        ''' </summary>
        ''' <remarks>Template: referenceId</remarks>
        <Obsolete("Use ReferenceId instead.")>
        Public Property RefId As String
            Get
                ' The obsolete name only forwards, so RefId and ReferenceId always share one
                ' stored value.
                Return Me.ReferenceId
            End Get
            Set(value As String)
                Me.ReferenceId = value
            End Set
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Serialization uses the parameterless constructor and may leave the reference empty; this
        ''' one is for code that builds links and requires a non-empty reference up front.
        ''' </summary>
        Public Sub New(referenceIdValue As String)
            Me.New()
            If referenceIdValue Is Nothing Then Throw New ArgumentNullException("referenceId")
            If referenceIdValue.Length = 0 Then Throw New ArgumentException(My.Resources.ReferenceIsEmpty, "referenceId")
            Me.ReferenceId = referenceIdValue
        End Sub

        ''' <summary>
        ''' Gets the instance link's referenced part instance.
        ''' </summary>
        ''' <param name="ctx">The Bxf context.</param>
        ''' <returns>The Bxf part within the library referenced by this part link.</returns>
        ''' <exception cref="ArgumentNullException">ctx is null.</exception>
        ''' <exception cref="InvalidOperationException">No part was found.</exception>
        Public Overridable Function GetImportInstance(ctx As ImportContext) As IComponentInstance Implements IReferencingLink.GetImportInstance
            ' Validation comes before any lookup: a missing context raises ArgumentNullException,
            ' and an unset or empty reference raises InvalidOperationException rather than
            ' reaching the library.
            If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
            If String.IsNullOrEmpty(Me.RefId) Then
                Throw New InvalidOperationException(My.Resources.InstanceHasNoRefId)
            End If

            ' Resolves the reference against the component table of the import context's library.
            Return ctx.Library.GetComponent(Me.RefId)

        End Function

        ''' <summary>
        ''' Gets the instance link's referenced machining instance.
        ''' </summary>
        ''' <param name="ctx">The import context.</param>
        ''' <returns>The Bxf part within the library referenced by this part link.</returns>
        ''' <exception cref="ArgumentNullException">ctx is null.</exception>
        ''' <exception cref="InvalidOperationException">No part was found.</exception>
        Public Overridable Function GetMachiningInstance(ctx As ImportContext) As IMachiningComponent Implements IReferencingLink.GetMachiningInstance
            If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))
            If String.IsNullOrEmpty(Me.RefId) Then
                Throw New InvalidOperationException("The instance link has no refId defined.")
            End If

            ' Same checks as GetImportInstance, but the ID is resolved against the library's
            ' machinings instead of its components.
            Return ctx.Library.GetMachining(Me.RefId)

        End Function

        <XmlAttribute("referenceId", DataType:="IDREF")>
        Public Property ReferenceId As String
            Get
                Return Me.referenceIdField
            End Get
            Set(value As String)
                Me.referenceIdField = value
            End Set
        End Property

    End Class

End Namespace
