' Describes a function unit that is imported as an assembly built from linked parts and
' components. Import hands the CreateParts iterator to ImportUtils.CreateAssembly, which receives
' the inserted instances lazily. CreateParts yields all part links first and then all component
' links, each in list order. It checks for cancellation before each link and logs and skips any
' link that fails, so one bad link does not stop the rest.
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.Util

Namespace Schema

<Serializable>
<AllowedInScene>
<System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")>
<System.ComponentModel.DesignerCategory("code")>
<XmlType([Namespace]:="http://www.evvovo.com/bxf2")>
<XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class FunctionUnit
    Inherits ReferenceableBXFObject
    Implements IImportableAndReferenceable

    ''' <summary>
    ''' The link lists are created in the constructor and exposed read-only, so deserialization
    ''' fills these instances in place.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private articleLinksField As Collection(Of ArticleLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private partLinksField As Collection(Of PartLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private componentLinksField As Collection(Of ComponentLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private modelKeyField As String

    Public Sub New()
        articleLinksField = New Collection(Of ArticleLink)()
        partLinksField = New Collection(Of PartLink)()
        componentLinksField = New Collection(Of ComponentLink)()
    End Sub

    Public Overrides ReadOnly Property DisplayTypeName As String
        Get
            Return My.Resources.BxfTypeFunctionUnit
        End Get
    End Property

    ''' <summary>
    ''' The link is built by the part's own CreateLink and cast to PartLink, so this relies on
    ''' Part.CreateLink returning a PartLink. Appending it puts the part after all existing part
    ''' links in import order.
    ''' </summary>
    Public Sub AddPart(idFactory As IIDFactory, part As Part, ParamArray transforms() As Transformation)
        PartLinks.Add(DirectCast(part.CreateLink(idFactory, transforms), PartLink))
    End Sub

    Public Function Import(ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
        If ctx Is Nothing Then
            Throw New ArgumentNullException("ctx")
        End If

        ' CreateParts is passed as a delegate, so no part is imported until CreateAssembly
        ' enumerates the iterator.
        Return ImportUtils.CreateAssembly(ctx, Me, AddressOf CreateParts)
    End Function

    Public Overrides Function CreateLink(idFactory As IIDFactory,
                                         ParamArray transforms() As Transformation) _
        As ITransformableReferencingLink
        Return New FunctionUnitLink(Me.Id, transforms)
    End Function

    ''' <summary>
    ''' Like the other Specified properties, these keep empty lists out of the written XML.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property ArticleLinksSpecified As Boolean
        Get
            Return ArticleLinks.Count <> 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property ComponentLinksSpecified As Boolean
        Get
            Return ComponentLinks.Count <> 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property PartLinksSpecified As Boolean
        Get
            Return PartLinks.Count <> 0
        End Get
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property ParametersSpecified As Boolean
        Get
            Return Parameters.Count <> 0
        End Get
    End Property

    <XmlArrayItem("articleLink", IsNullable:=False)>
    <XmlArray("articleLinks")>
    Public ReadOnly Property ArticleLinks As Collection(Of ArticleLink)
        Get
            Return articleLinksField
        End Get
    End Property

    <XmlArrayItem("partLink", IsNullable:=False)>
    <XmlArray("partLinks")>
    Public ReadOnly Property PartLinks As Collection(Of PartLink)
        Get
            Return partLinksField
        End Get
    End Property

    <XmlArrayItem("componentLink", IsNullable:=False)>
    <XmlArray("componentLinks")>
    Public ReadOnly Property ComponentLinks As Collection(Of ComponentLink)
        Get
            Return componentLinksField
        End Get
    End Property

    <XmlAttribute("modelKey")>
    Public Property ModelKey As String
        Get
            Return modelKeyField
        End Get
        Set(value As String)
            modelKeyField = value
        End Set
    End Property

    ''' <summary>
    ''' Because this is an iterator, each link is imported only when the consumer asks for the next
    ''' instance.
    ''' </summary>
    Private Iterator Function CreateParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
        'The BXF documentation says that the parts must be imported in the same order as they are listed

        If Me.PartLinks IsNot Nothing Then
            For Each link In Me.PartLinks
                ' Exiting here ends the enumeration early; instances already yielded stay with the
                ' consumer, and the remaining part and component links are never imported.
                If ctx.IsCanceled Then
                    Exit Function
                End If

                Try
                    ' ImportLinked receives the expected type, Part here and Component below, to
                    ' resolve the link; a Nothing result is skipped without a message.
                    Dim importedPart As ImportedComponentInstance = ImportUtils.ImportLinked(ctx, link, GetType(Part))

                    If importedPart IsNot Nothing Then
                        Yield importedPart
                    End If
                Catch ex As Exception
                    ' The error is recorded in the import messages with the failing RefId, and the
                    ' loop continues with the next link.
                    ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Error,
                                           String.Format("Failed to import part '{0}'.", link.RefId), ex)
                End Try
            Next
        End If


        ' Components are only imported after every part link has been handled, so they always
        ' follow the parts in the yielded order.
        If Me.ComponentLinks IsNot Nothing Then
            For Each link In Me.ComponentLinks
                If ctx.IsCanceled Then
                    Exit Function
                End If

                Try
                    Dim importedComponent As ImportedComponentInstance =
                            ImportUtils.ImportLinked(ctx, link, GetType(Component))

                    If importedComponent IsNot Nothing Then
                        Yield importedComponent
                    End If
                Catch ex As Exception
                    ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Error,
                                           String.Format("Failed to import component '{0}'.", link.RefId), ex)
                End Try
            Next
        End If
    End Function

End Class

End Namespace
