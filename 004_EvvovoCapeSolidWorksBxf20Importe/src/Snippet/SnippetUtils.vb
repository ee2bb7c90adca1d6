Imports System.Globalization
Imports System.Collections.Generic

Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Namespace Snippet
Public NotInheritable Class SnippetUtils
	Private Sub New()
	End Sub

	''' <summary>
	''' Copies the general properties of a reference object.
	''' </summary>
	Public Shared Sub CopyBasics(fromInstance As ReferenceableBXFObject, toInstance As ReferenceableBXFObject)
		' The BxfObject overload does not copy Id, so it is set here.
		CopyBasics(CType(fromInstance, BxfObject), CType(toInstance, BxfObject))
		toInstance.Id = fromInstance.Id
	End Sub

	''' <summary>
	''' Copies the general properties of a bxf object.
	''' </summary>
	Public Shared Sub CopyBasics(fromInstance As BxfObject, toInstance As BxfObject)
		' copy parameters
		For Each param In fromInstance.Parameters
			' Appended to the target's existing parameters; copying twice into the same target
			' duplicates them.
			toInstance.Parameters.Add(param)
		Next

		toInstance.Description = fromInstance.Description
	End Sub

	''' <summary>
	''' Copies the general properties of an object.
	''' </summary>
	Public Shared Sub CopyBasics(fromInstance As Machining, toInstance As Machining)
		' Goes through the referenceable overload so Id, parameters and description are copied
		' too.
		CopyBasics(CType(fromInstance, ReferenceableBXFObject), CType(toInstance, ReferenceableBXFObject))
		toInstance.ModelKey = fromInstance.ModelKey
		toInstance.Uid = fromInstance.Uid
	End Sub

	''' <summary>
	''' Copies the general properties of a link.
	''' </summary>
	Public Shared Sub CopyBasics(fromLink As BXFObjectLink, toLink As BXFObjectLink)
		CopyBasics(CType(fromLink, BxfObject), CType(toLink, BxfObject))
		toLink.ReferenceId = fromLink.ReferenceId
	End Sub

	''' <summary>
	''' Copies the general properties of a link.
	''' </summary>
	Public Shared Sub CopyBasics(fromLink As TransformableReferenceableBXFObjectLink, toLink As TransformableReferenceableBXFObjectLink)
		CopyBasics(CType(fromLink, BXFObjectLink), CType(toLink, BXFObjectLink))
		toLink.ReferenceId = fromLink.ReferenceId

		' Appended, not replaced; the target's existing transformations stay and come first.
		For Each trans In fromLink.Transformations
			toLink.Transformations.Add(trans)
		Next
	End Sub

	''' <summary>
	''' Copies the general properties of a link.
	''' </summary>
	Public Shared Sub CopyBasics(fromLink As TransformableBXFObjectLink, toLink As TransformableBXFObjectLink)
		CopyBasics(CType(fromLink, BXFObjectLink), CType(toLink, BXFObjectLink))

		For Each trans In fromLink.Transformations
			toLink.Transformations.Add(trans)
		Next
	End Sub

	''' <summary>
	''' Copies the general properties of a link.
	''' </summary>
	Public Shared Sub CopyBasics(fromLink As ReferenceableBXFObjectLink, toLink As ReferenceableBXFObjectLink)
		CopyBasics(CType(fromLink, BXFObjectLink), CType(toLink, BXFObjectLink))
		toLink.ReferenceId = fromLink.ReferenceId
	End Sub

	''' <summary>
	''' Provides realization of template instance contained in snippets.
	''' </summary>
	Public Shared Function Realize(Of T)(instance As T, solver As IFunctionResolver, [variant] As String) As T
		' Objects that are not templates for T are returned unchanged, so plain and template
		' entries can be mixed.
		Dim template = TryCast(instance, ITemplate(Of T))

		If template IsNot Nothing Then
			Return template.Realize(solver, [variant])
		End If

		Return instance
	End Function

	''' <summary>
	''' Provides realization of snippet instances by adding realized instances to the given collection.
	''' </summary>
	''' <param name="items">The snippet instances to realize..</param>
	''' <param name="solver">Resolving functions.</param>
	''' <param name="variant">Variant of object.</param>
	''' <param name="addTo">Target collection for realized instances.</param>
	Public Shared Sub RealizeAndAdd(Of T)(
		items As IEnumerable(Of T), solver As IFunctionResolver, [variant] As String,
		addTo As ICollection(Of T))
		For Each instance In items
			addTo.Add(Realize(Of T)(instance, solver, [variant]))
		Next
	End Sub

	''' <summary>
	''' Resolves values beginning with '=' by using the given function solver. Other values are assumed to be plain numbers.
	''' </summary>
	Public Shared Function ResolveFormula(solver As IFunctionResolver, value As String) As Double
		' Text after "=" goes to the solver, e.g. "=a+b" resolves "a+b". A null value throws here.
		If value.StartsWith("=") Then
			Return solver.Resolve(value.Substring(1))
		End If

		' Invariant culture: "1.5" parses on every system locale, while "1,5" throws a
		' FormatException because thousands separators are not allowed.
		Return Double.Parse(value, NumberStyles.Float, CultureInfo.InvariantCulture)
	End Function

	''' <summary>
	''' Converts the given core library to a regular library.
	''' </summary>
	''' <param name="library">Core library.</param>
	''' <param name="solver">Functions to use when resolving formulas.</param>
	Public Shared Function ToRealLibrary(library As CoreLibrary, solver As IFunctionResolver, [variant] As String) As Library
		' Builds a new library; the core library is not modified. Items keep their order within
		' each list.
		Dim realLib As New Library

		' Realize contained components
		For Each coreComponent In library.Components
			realLib.Components.Add(Realize(Of Component)(coreComponent, solver, [variant]))
		Next

		' Realize contained machining groups
		For Each coreMachiningGroup In library.MachiningGroups
			realLib.MachiningGroups.Add(Realize(Of MachiningGroup)(coreMachiningGroup, solver, [variant]))
		Next

		' Realize contained machinings files
		For Each coreMachining In library.Machinings
			realLib.Machinings.Add(Realize(Of Machining)(coreMachining, solver, [variant]))
		Next

		Return realLib
	End Function

	''' <summary>
	''' Filters items by variant
	''' </summary>
	Public Shared Iterator Function FilterForVariant(Of T)(items As IEnumerable(Of T), [variant] As String) As IEnumerable(Of T)
		For Each item As T In items
			Dim filterable As IFilterable = TryCast(item, IFilterable)
			' Items without a filter or with an empty variant match every variant; otherwise the
			' variant must be equal.
			If filterable Is Nothing _
				OrElse String.IsNullOrEmpty(filterable.Variant) _
				OrElse (filterable.Variant = [variant]) Then
				Yield item
			End If
		Next
	End Function

End Class
End Namespace
