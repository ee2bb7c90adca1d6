' Schema type for a container that links to function units and imports itself as an assembly
' document. Import passes CreateParts to CreateAssembly as the source of the assembly's parts.
' CreateParts is an iterator, so each linked function unit is imported only as CreateAssembly
' enumerates it. A failing link is logged and skipped so the remaining links still import, and a
' cancellation stops the enumeration. AddFunctionUnit adds links built by the unit's own
' CreateLink.
Imports System.Collections.ObjectModel
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.ImportUtils

Namespace Schema

    <System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0")> _
    <Serializable()> _
    <System.ComponentModel.DesignerCategoryAttribute("code")> _
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2")> _
    <System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)> _
    <Components.AllowedInScene>
    Public Class Container
        Inherits ReferenceableBXFObject
        Implements IImportableAndReferenceable
        ''' <summary>
        ''' The display name of the type comes from the resources, so it follows the resource
        ''' language.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayTypeName As String
            Get
                Return My.Resources.BxfTypeContainer
            End Get
        End Property

        Public Sub AddFunctionUnit(idFactory As IIDFactory, functionUnit As FunctionUnit, ParamArray transforms() As Transformation)
            ' The unit's CreateLink result is cast to FunctionUnitLink; any other link type makes
            ' this line throw an InvalidCastException.
            FunctionUnitLinks.Add(DirectCast(functionUnit.CreateLink(idFactory, transforms), FunctionUnitLink))
        End Sub

        Public Function Import(ctx As ImportContext) As IDocumentWrapper Implements IImportable.Import
            If ctx Is Nothing Then Throw New ArgumentNullException(NameOf(ctx))

            ' Passing the iterator as a delegate defers all part imports until CreateAssembly
            ' enumerates them.
            Return CreateAssembly(ctx, Me, AddressOf CreateParts)
        End Function

        Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
            ' The new link refers to this container's Id and carries the given transformations.
            Return New FunctionUnitLink(Me.Id, transforms)
        End Function

        Private Iterator Function CreateParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
            If Me.FunctionUnitLinks IsNot Nothing Then
                For Each link As FunctionUnitLink In Me.FunctionUnitLinks
                    ' Cancellation is checked before each link, so a cancel raised during one
                    ' import stops before the next link starts.
                    If ctx.IsCanceled Then
                        Exit For
                    End If

                    Try
                        ' ImportLinked resolves the link's target as a FunctionUnit and imports
                        ' it. A Nothing result yields no instance.
                        Dim inst As ImportedComponentInstance = ImportLinked(ctx, link, GetType(FunctionUnit))

                        If inst IsNot Nothing Then
                            Yield inst
                        End If
                    Catch ex As Exception
                        ' The error is logged with the link's RefId and the loop moves on, so one
                        ' bad function unit does not stop the others.
                        ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.[Error], $"Failed to import part '{link.RefId}'.", ex)
                    End Try
                Next
            End If
        End Function

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
        Public ReadOnly Property FunctionUnitLinksSpecified As Boolean
            Get
                ' Follows XmlSerializer's "Specified" pattern: an empty link list writes no
                ' <functionUnitLinks> element. The attributes above hide it from the debugger and
                ' the editor.
                Return (Me.FunctionUnitLinks.Count <> 0)
            End Get
        End Property

        ''' <summary>
        ''' Each link is written as a &lt;functionUnitLink&gt; item inside
        ''' &lt;functionUnitLinks&gt;. Being read-only, the collection is filled in place when read.
        ''' </summary>
        <XmlArrayItem("functionUnitLink", IsNullable:=False)>
        <XmlArray("functionUnitLinks")>
        Public ReadOnly Property FunctionUnitLinks As Collection(Of FunctionUnitLink) = New Collection(Of FunctionUnitLink)

        ''' <summary>
        ''' The boundary element can hold any Geometry subtype registered on BxfObject, such as Box,
        ''' Cylinder or Prism.
        ''' </summary>
        <XmlElement("boundary")>
        Public Property Boundary As Geometry

        ''' <summary>
        ''' Serialized as the "modelKey" attribute.
        ''' </summary>
        <XmlAttribute("modelKey")>
        Public Property ModelKey As String

    End Class

End Namespace
