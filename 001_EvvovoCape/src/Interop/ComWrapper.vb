Option Explicit On
Option Strict On
Option Infer On

Imports System.Runtime.InteropServices

Namespace Interop
	''' <summary>
	''' Provides utilities for working with COM objects.
	''' </summary>
	<Obsolete("Funktioniert nicht wie gedacht.")>
	<DebuggerDisplay("{Instance,nq}")>
	Public Structure ComWrapper(Of T)
		Implements IEquatable(Of ComWrapper(Of T))
		Implements IDisposable

		''' <summary>
		''' Initializes a new comwrapper.
		''' </summary>
		''' <param name="instance">instance to wrap.</param>
		''' <param name="doFinalRelease">If set to True, does a final release. If false,
		''' merely decrements release count.</param>
		Public Sub New(instance As T, doFinalRelease As Boolean)
			' Me.New() sets all fields to their defaults before assignment.
			Me.New()
			_instance = instance
			_doFinalRelease = doFinalRelease
		End Sub

		''' <summary>
		''' Gets the wrapper instance if it has not been disposed, or nothing if
		''' it has been.
		''' </summary>
		Public ReadOnly Property Instance As T

		Dim _doFinalRelease As Boolean

		'IDisposable
		Private disposedValue As Boolean

		Private Sub Dispose(disposing As Boolean)
			If Not Me.disposedValue Then
				If disposing AndAlso _instance IsNot Nothing Then
					' doFinalRelease chooses between dropping the reference count by one and
					' dropping it to zero.
					If Not _doFinalRelease Then
						Marshal.ReleaseComObject(_instance)
					Else
						Marshal.FinalReleaseComObject(_instance)
					End If
					' Clearing the field keeps a repeated Dispose from releasing again, and makes
					' Instance return Nothing afterwards.
					_instance = Nothing
				End If
			End If
			Me.disposedValue = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		''' <overloads>Implements <see cref="IEquatable"/>.</overloads>
		''' <summary>Compares this object with <paramref name="obj"/> for equality.</summary>
		''' <param name="obj">Object to compare.</param>
		''' <returns>True if equals, otherwise False.</returns>
		Public Overrides Function Equals(obj As Object) As Boolean
			If TypeOf obj Is ComWrapper(Of T) Then
				Return Equals(CType(obj, ComWrapper(Of T)))
			Else
				Return False
			End If
		End Function

		''' <summary>Returns the hash code for this instance.</summary>
		Public Overrides Function GetHashCode() As Integer
			' The hash is taken from Instance so that wrappers that compare equal also hash equal.
			' 0 stands for no instance.
			If Instance IsNot Nothing Then
				Return Instance.GetHashCode
			Else
				Return 0
			End If
		End Function

		''' <overloads>Type safe comparison.</overloads>
		''' <summary>Type safe comparison for equality.</summary>
		''' <param name="other"></param>
		Public Overloads Function Equals(other As ComWrapper(Of T)) As Boolean Implements System.IEquatable(Of ComWrapper(Of T)).Equals
			Return Object.Equals(Me.Instance, other.Instance)
		End Function

		''' <summary>Equality operator.</summary>
		Public Shared Operator =(objA As ComWrapper(Of T), objB As ComWrapper(Of T)) As Boolean
			' Object.Equals boxes both values and reaches the typed Equals through the
			' Equals(Object) override.
			Return Object.Equals(objA, objB)
		End Operator

		''' <summary>InEquality operator.</summary>
		Public Shared Operator <>(objA As ComWrapper(Of T), objB As ComWrapper(Of T)) As Boolean
			Return Not (objA = objB)
		End Operator
	End Structure
End Namespace
