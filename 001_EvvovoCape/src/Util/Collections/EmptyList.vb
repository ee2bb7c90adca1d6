' Provides a read-only list that is always empty, with one shared instance per T through Instance.
' Mutating members throw NotSupportedException. Query members give the answer that fits an empty
' list: Count 0, Contains False, IndexOf -1, and enumeration through the shared EmptyEnumerator.
Imports System.Collections
Imports System.Collections.Generic

Namespace Util.Collections

''' <summary>
''' Represents an empty, read only, list.
''' </summary>
Public NotInheritable Class EmptyList(Of T)
    Implements IList(Of T)

    ''' <summary>
    ''' Gets an already instantiated instance an empty list of T.
    ''' </summary>
    Public Shared ReadOnly Instance As EmptyList(Of T) = New EmptyList(Of T)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EmptyList(Of T)"/> class. 
    ''' Do not use this constructor, however. Use the <see cref="Instance"/> field
    ''' and save memory on empty lists.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add
        Throw New NotSupportedException("Cannot add items to this collection.")
    End Sub

    Public Sub Clear() Implements ICollection(Of T).Clear
        Throw New NotSupportedException("Cannot modify this list.")
    End Sub

    ''' <summary>
    ''' Returns False for every item, including the default value of T.
    ''' </summary>
    Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
        Return False
    End Function

    ''' <summary>
    ''' Does nothing because there is nothing to copy. The array and the index are not checked.
    ''' </summary>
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

    ''' <summary>
    ''' Returns False instead of throwing, which ICollection allows when the item is not present.
    ''' </summary>
    Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
        Return False
    End Function

    Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
        Return -1
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
        Throw New NotSupportedException("Cannot add items to this collection.")
    End Sub

    ''' <summary>
    ''' The getter throws for every index, because no index is valid in a list with zero elements.
    ''' </summary>
    Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
        Get
            Throw New ArgumentOutOfRangeException("index", "This list contains no elements.")
        End Get

        Set(value As T)
            Throw New NotSupportedException("Cannot modify this list.")

        End Set
    End Property

    Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
        Throw New NotSupportedException("Cannot modify this list.")
    End Sub

    ''' <summary>
    ''' The shared enumerator's MoveNext is always False and its Reset and Dispose do nothing, so
    ''' one instance can be handed to every caller.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return EmptyEnumerator(Of T).Instance
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return EmptyEnumerator(Of T).Instance
    End Function

End Class

End Namespace
