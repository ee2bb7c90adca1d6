' Builds a snippet by adding machinings, machining groups and components to its library, giving
' any item without an Id a sequential identifier. Clear starts a fresh snippet whose head carries
' the unit given at construction. It either keeps or restarts the ID counter, so IDs stay unique
' across cleared snippets unless reset.
#Region "Imports Statements"

Imports System.Globalization

Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

#End Region

Namespace Snippet
Public Class BxfSnippetBuilder

	#Region "Constructors"

	Public Sub New(unit As Unit)
		' Initialize snippet.
		_unit = unit
		Me.Clear(False)
	End Sub

	#End Region

	#Region "Methods"

	Public Sub Clear(resetIds As Boolean)
		_snippet = New Schema.Snippet()
		_snippet.Head = New SnippetHead(_unit)

		If resetIds Then
			_nextId = 1
		End If
	End Sub

	Public Function CreateID() As String
		' The number is zero-padded to four digits: a counter of 7 gives ID0007, and past 9999 it
		' simply widens, giving ID10000.
		Dim id As String = String.Format(CultureInfo.InvariantCulture, "ID{0:D4}", _nextId)
        _nextId += 1
        Return id
	End Function

	''' <summary>
	''' If an existing library entry Equals the argument, that entry is returned instead of adding a
	''' duplicate. Callers should use the returned instance, whose Id may differ from the one passed
	''' in.
	''' </summary>
	Public Function AddToLibrary(machining As Machining) As Machining
		For Each item In _snippet.Library.Machinings
			If (item.Equals(machining)) Then
				Return item
			End If
		Next

		If (machining.Id Is Nothing) Then
			machining.Id = CreateID()
		End If

		_snippet.Library.Machinings.Add(machining)
		Return machining
	End Function

	Public Function AddToLibrary(machiningGroup As MachiningGroup) As MachiningGroup
		For Each item As MachiningGroup In _snippet.Library.MachiningGroups
			If (item.Equals(machiningGroup)) Then
				Return item
			End If
		Next

		If machiningGroup.Id Is Nothing Then
			machiningGroup.Id = CreateID()
		End If

		_snippet.Library.MachiningGroups.Add(machiningGroup)
		Return machiningGroup
	End Function

	Public Sub AddToLibrary(component As Component)
		If component Is Nothing Then
			Throw New System.ArgumentNullException(NameOf(component))
		End If

		If (component.Id Is Nothing) Then
			component.Id = CreateID()
		End If

		_snippet.Library.Components.Add(component)
	End Sub

	#End Region

	#Region "Properties"

	Public ReadOnly Property Value() As Schema.Snippet
		Get
			Return _snippet
		End Get
	End Property

	#End Region

	#Region "Fields"

	Private _snippet As New Schema.Snippet()
	Private ReadOnly _unit As Unit
	Private _nextId As Integer = 1

	#End Region
End Class
End Namespace
