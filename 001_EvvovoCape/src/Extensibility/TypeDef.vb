' Describes a type by its full name plus either a code base path or an assembly name, so the
' description can be stored as XML and resolved back to a Type later. GetReflectedType loads the
' type on first use and caches it. ToString builds the same name-and-location text that appears in
' its load error.
Option Explicit On
Option Strict On
Option Infer On

Imports System
Imports System.Diagnostics
Imports System.Reflection
Imports System.Text
Imports System.Xml.Serialization

Namespace Extensibility
	''' <summary>
	''' Describes a CLI type.
	''' </summary>
	<XmlType("Type")>
	<DebuggerDisplay("{Name,nq}")>
	Public Class TypeDef

		Public Sub New()
		End Sub

		Public Sub New(typeName As String, assembly As String, codeBase As String)
			If String.IsNullOrWhiteSpace(typeName) Then Throw New ArgumentException("No Name specified.", NameOf(typeName))

			Me.Name = typeName
			Me.Assembly = assembly
			Me.Codebase = codeBase
		End Sub

		Public Sub New(type As Type)
			If type Is Nothing Then Throw New ArgumentNullException(NameOf(type))

			Me.Name = type.FullName
			Me.Assembly = type.Assembly.FullName
			Me.Codebase = type.Assembly.Location
		End Sub


		<XmlElement()>
		Public Property Assembly As String

		<XmlElement()>
		Public Property Codebase As String

		<XmlAttribute()>
		Public Property Name As String


		<XmlIgnore()>
		Dim _reflectedType As Type

		''' <summary>
		''' Parses the type using current information, <see cref="Assembly"/> and
		''' <see cref="CodeBase"/>. If any of these are present, it loads the type;
		''' otherwise, it uses the type from <paramref name="context"/>.
		''' </summary>
		Public Function GetReflectedType(context As Assembly) As Type

			' The type is resolved once per instance. Later calls return the cached Type even when
			' a different context is passed or the properties have since changed. The source is
			' chosen in this order: code base first, then assembly name, then context.
			If _reflectedType Is Nothing Then

				Dim loadOptions As Assembly
				If Not String.IsNullOrEmpty(Me.Codebase) Then
					loadOptions = System.Reflection.Assembly.LoadFrom(Me.Codebase)
				ElseIf Not String.IsNullOrEmpty(Me.Assembly) Then
					loadOptions = System.Reflection.Assembly.Load(Me.Assembly)
				Else
					loadOptions = context
				End If

				' Reached when the chosen source is Nothing, for example when there is no code
				' base or assembly name and context is Nothing.
				If loadOptions Is Nothing Then Throw New TypeLoadException(String.Format(Globalization.CultureInfo.CurrentCulture, "Failed to load assembly for type type '{0}'.", ToString))

				' GetType returns Nothing when the name is not found, so nothing is cached and the
				' next call tries to load again.
				_reflectedType = loadOptions.GetType(Name)
			End If

			Return _reflectedType
		End Function

		Public Overrides Function ToString() As String
			Dim sb As New System.Text.StringBuilder(Name)

			If Not String.IsNullOrEmpty(Codebase) Then
				sb.Append("@").Append(Codebase)
			ElseIf Not String.IsNullOrEmpty(Assembly) Then
				sb.Append("@").Append(Assembly)
			End If

			Return sb.ToString
		End Function

	End Class


End Namespace
