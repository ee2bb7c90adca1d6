' Provides a read-only set that is always empty, with one shared instance per T. The set relations
' follow from having no elements: it is a subset of every sequence, a superset only of an empty
' one, a proper subset only of a non-empty one, and it never overlaps. Operations that could only
' add elements throw NotSupportedException. ExceptWith and IntersectWith do nothing, because
' removing from an empty set leaves it empty.
Imports System.Collections
Imports System.Collections.Generic

Namespace Util.Collections

''' <summary>
''' Represents an empty, read only, set.
''' </summary>
Public NotInheritable Class EmptySet(Of T)
    Implements ISet(Of T)

    ''' <summary>
    ''' Gets an already instantiated instance an empty set of T.
    ''' </summary>
    Public Shared ReadOnly Instance As EmptySet(Of T) = New EmptySet(Of T)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EmptySet(Of T)"/> class.
    ''' Do not use this constructor, however. Use the <see cref="Instance"/> field
    ''' and save memory on empty lists.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' ICollection's Add is implemented privately, so the public Add is the ISet overload that
    ''' returns Boolean. Both throw.
    ''' </summary>
    Private Sub ICollection_Add(ByVal item As T) Implements ICollection(Of T).Add
        Throw New NotSupportedException("Cannot add items to this set.")
    End Sub

    Public Sub Clear() Implements ICollection(Of T).Clear
        Throw New NotSupportedException("Cannot modify this set.")
    End Sub

    Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return False
    End Function

    Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo

    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
        Get
            Return True
        End Get
    End Property

    Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        Return False
    End Function

    ''' <summary>
    ''' Throws instead of returning False, because adding would change the set.
    ''' </summary>
    Public Function Add(ByVal item As T) As Boolean Implements ISet(Of T).Add
        Throw New NotSupportedException("Cannot add items to this set.")
    End Function

    ''' <summary>
    ''' Removing elements from an empty set leaves it empty, so nothing happens. The argument is not
    ''' enumerated or checked.
    ''' </summary>
    Public Sub ExceptWith(ByVal other As IEnumerable(Of T)) Implements ISet(Of T).ExceptWith

    End Sub

    ''' <summary>
    ''' The intersection with an empty set is empty, so nothing changes.
    ''' </summary>
    Public Sub IntersectWith(ByVal other As IEnumerable(Of T)) Implements ISet(Of T).IntersectWith

    End Sub

    ''' <summary>
    ''' True as soon as other yields one element. For example, the empty set compared with {1} gives
    ''' True, and compared with an empty sequence gives False. Only the first MoveNext is needed.
    ''' </summary>
    Public Function IsProperSubsetOf(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).IsProperSubsetOf
        Using enumerator As IEnumerator(Of T) = other.GetEnumerator()
            Return enumerator.MoveNext()
        End Using
    End Function

    ''' <summary>
    ''' Being a proper superset would require an element that other lacks, which an empty set cannot
    ''' have.
    ''' </summary>
    Public Function IsProperSupersetOf(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).IsProperSupersetOf
        Return False
    End Function

    ''' <summary>
    ''' The empty set is a subset of every sequence, so other is not enumerated.
    ''' </summary>
    Public Function IsSubsetOf(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).IsSubsetOf
        Return True
    End Function

    ''' <summary>
    ''' True only when other is empty. For example, the empty set compared with {1} gives False.
    ''' </summary>
    Public Function IsSupersetOf(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).IsSupersetOf
        Using enumerator As IEnumerator(Of T) = other.GetEnumerator()
            Return Not enumerator.MoveNext()
        End Using
    End Function

    ''' <summary>
    ''' With no elements, the set can share none with other.
    ''' </summary>
    Public Function Overlaps(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).Overlaps
        Return False
    End Function

    ''' <summary>
    ''' Uses the same emptiness test as IsSupersetOf, but checks other for Nothing first.
    ''' </summary>
    Public Function SetEquals(ByVal other As IEnumerable(Of T)) As Boolean Implements ISet(Of T).SetEquals
        If other Is Nothing Then
            Throw New ArgumentNullException("other")
        End If

        Using enumerator As IEnumerator(Of T) = other.GetEnumerator()
            Return Not enumerator.MoveNext()
        End Using
    End Function

    ''' <summary>
    ''' Throws for every argument, including an empty other that would leave the set unchanged.
    ''' </summary>
    Public Sub SymmetricExceptWith(ByVal other As IEnumerable(Of T)) Implements ISet(Of T).SymmetricExceptWith
        Throw New NotSupportedException("Cannot modify this set.")
    End Sub

    ''' <summary>
    ''' Throws for every argument, including an empty other, just as SymmetricExceptWith does.
    ''' </summary>
    Public Sub UnionWith(ByVal other As IEnumerable(Of T)) Implements ISet(Of T).UnionWith
        Throw New NotSupportedException("Cannot modify this set.")
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return EmptyEnumerator(Of T).Instance
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return EmptyEnumerator(Of T).Instance
    End Function

End Class


End Namespace
