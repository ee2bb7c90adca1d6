Imports System.Collections.ObjectModel
Imports System.Xml.Serialization

Namespace Schema
''' <summary>
''' A link to a library item that places it by its transformations.
''' </summary>
<Serializable(),
 XmlInclude(GetType(ComponentLink)),
 XmlInclude(GetType(ContainerLink)),
 XmlInclude(GetType(FunctionUnitLink)),
 XmlInclude(GetType(PartLink)),
 XmlInclude(GetType(CabinetLink)),
 XmlInclude(GetType(CabinetGroupLink)),
 XmlInclude(GetType(ArticleLink)),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class TransformableBXFObjectLink
    Inherits BXFObjectLink
    Implements ITransformableReferencingLink

    ''' <summary>
    ''' XmlSerializer uses this constructor. Transformations starts empty and is filled from the
    ''' XML.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The referenced id goes to BXFObjectLink. Transformations are appended in the order given,
    ''' and that order is the order JoinTransforms later receives.
    ''' </summary>
    Public Sub New(referenceId As String, ParamArray transforms As Transformation())
        MyBase.New(referenceId)
        ' A caller may pass Nothing explicitly for the ParamArray. This check keeps that from
        ' throwing and leaves the list empty.
        If transforms IsNot Nothing Then
            For Each transform As Transformation In transforms
                Me.Transformations.Add(transform)
            Next
        End If
    End Sub

    ''' <summary>
    ''' XmlSerializer's Specified pattern: the transformations element is written only when there is
    ''' at least one transformation.
    ''' </summary>
    Public ReadOnly Property TransformationsSpecified As Boolean
        Get
            Return Me.Transformations.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Get-only collection: when reading, XmlSerializer adds each transformation element to this
    ''' existing instance.
    ''' </summary>
    <XmlArrayItem("transformation", IsNullable:=False)>
    <XmlArray("transformations")>
    Public ReadOnly Property Transformations As Collection(Of Transformation) = New Collection(Of Transformation)

    ''' <summary>
    ''' The explicit interface member exposes the same list as an IEnumerable to ITransformableLink
    ''' callers.
    ''' </summary>
    Private ReadOnly Property ITransformableLink_Transformations As IEnumerable(Of Transformation) Implements ITransformableLink.Transformations
        Get
            Return Me.Transformations
        End Get
    End Property

    ''' <summary>
    ''' Satisfies ITransformableReferencingLink with the ReferenceId inherited from BXFObjectLink,
    ''' so no second id is stored.
    ''' </summary>
    Private ReadOnly Property ITransformableReferencingLink_ReferenceId As String Implements ITransformableReferencingLink.ReferenceId
        Get
            Return Me.ReferenceId
        End Get
    End Property

    ''' <summary>
    ''' The link's transformations joined onto <paramref name="parentTransform"/>.
    ''' </summary>
    Public Function CreateTransform(ctx As ImportContext, Optional parentTransform As Global.SolidWorks.Interop.sldworks.IMathTransform = Nothing) As Global.SolidWorks.Interop.sldworks.IMathTransform Implements ITransformableLink.CreateTransform
        ' When parentTransform is omitted it is Nothing, and only this link's own transformations
        ' are joined. The list is passed in its stored order.
        Return Util.BxfMathUtils.JoinTransforms(ctx, parentTransform, Me.Transformations)
    End Function
End Class
End Namespace
