Imports System.Collections
Imports System.Collections.Generic

Namespace Util.Collections

''' <summary>
''' Represents an empty, read only, dictionary.
''' </summary>
Public NotInheritable Class EmptyDictionary(Of TKey, TValue)
    Implements IDictionary(Of TKey, TValue)

    ''' <summary>
    ''' Gets an already instantiated instance an empty dictionary of T.
    ''' </summary>
    <Obsolete("Should not have ")>
    Public Shared ReadOnly Instance As EmptyDictionary(Of TKey, TValue) = New EmptyDictionary(Of TKey, TValue)

    Public Shared ReadOnly Property Instance2 As EmptyDictionary(Of TKey, TValue)
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Initializes a new instance of the <see cref="EmptyDictionary(Of TKey, TValue)" /> class. Do not use this constructor, however. Use the <see cref="Instance" /> field
    ''' and save memory on empty dictionaries.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Adds the specified item.
    ''' </summary>
    ''' <param name="item">The item.</param>
    ''' <exception cref="NotSupportedException"></exception>
    Public Sub Add(ByVal item As KeyValuePair(Of TKey, TValue)) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Add
        ' Members that would add or replace items throw. Remove only reports False, because there
        ' is nothing to remove.
        Throw New NotSupportedException("Cannot add items to read only collection.")
    End Sub

    ''' <summary>
    ''' Clears this instance.
    ''' </summary>
    ''' <exception cref="NotSupportedException"></exception>
    Public Sub Clear() Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Clear
        Throw New NotSupportedException("Cannot modify this dictionary.")
    End Sub

    ''' <summary>
    ''' Determines whether dictionary contains the specified item.
    ''' </summary>
    ''' <param name="item">The item.</param>
    ''' <returns></returns>
    Public Function Contains(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Contains
        Return False
    End Function

    ''' <summary>
    ''' There is nothing to copy. The array and index are not checked.
    ''' </summary>
    Public Sub CopyTo(ByVal array() As KeyValuePair(Of TKey, TValue), ByVal arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of TKey, TValue)).CopyTo

    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Count
        Get
            Return 0
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).IsReadOnly
        Get
            Return True
        End Get
    End Property

    Public Function Remove(ByVal item As KeyValuePair(Of TKey, TValue)) As Boolean Implements ICollection(Of KeyValuePair(Of TKey, TValue)).Remove
        Return False
    End Function

    Public Sub Add(ByVal key As TKey, ByVal value As TValue) Implements IDictionary(Of TKey, TValue).Add
        Throw New NotSupportedException("Cannot add items to read only collection.")
    End Sub

    ''' <summary>
    ''' Determines whether dictionary contains the specified item.
    ''' </summary>
    ''' <param name="key">The key of the item.</param>
    ''' <returns></returns>
    Public Function ContainsKey(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).ContainsKey
        ' No key is ever present. The key is not checked for Nothing.
        Return False
    End Function

    Public Property Item(ByVal key As TKey) As TValue Implements IDictionary(Of TKey, TValue).Item
        Get
            ' This throws KeyNotFoundException, the same as a dictionary does for a missing key.
            ' Use TryGetValue to avoid the exception.
            Throw New KeyNotFoundException("The list is empty.")
        End Get
        Set(value As TValue)
            Throw New NotSupportedException("Cannot modify this dictionary.")
        End Set
    End Property

    Public ReadOnly Property Keys() As System.Collections.Generic.ICollection(Of TKey) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Keys
        Get
            ' Keys and Values return shared, read-only empty lists.
            Return EmptyList(Of TKey).Instance
        End Get
    End Property

    Public Function Remove(ByVal key As TKey) As Boolean Implements IDictionary(Of TKey, TValue).Remove
        Return False
    End Function

    Public Function TryGetValue(ByVal key As TKey, <Runtime.InteropServices.Out()> ByRef value As TValue) As Boolean Implements IDictionary(Of TKey, TValue).TryGetValue
        Return False
    End Function

    Public ReadOnly Property Values() As ICollection(Of TValue) Implements System.Collections.Generic.IDictionary(Of TKey, TValue).Values
        Get
            Return EmptyList(Of TValue).Instance
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of TKey, TValue)) Implements IEnumerable(Of KeyValuePair(Of TKey, TValue)).GetEnumerator
        Return EmptyEnumerator(Of KeyValuePair(Of TKey, TValue)).Instance
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' This returns the same shared enumerator as the generic version.
        Return GetEnumerator()
    End Function

End Class

End Namespace
