Imports System
Imports System.Collections.Specialized
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports System.Linq

Namespace Util
    ''' <summary>
    ''' Represents a collection of <see cref="System.String"/> objects
    ''' that additionally supports inserting and removal of strings at the 
    ''' beginning of the collection. When adding a string that is already
    ''' part of the collection, the occurence of it is removed and the
    ''' string is inserted at the beginning. For this, a maximum of entries
    ''' can be specified and if the maximum is exceeded, the last item 
    ''' is removed.
    ''' If a default entry is specified, it is added at the end of the 
    ''' collection that returned by calling the <see cref="GetBindingValues()"/>
    ''' method, which is intended to be used for databinding.
    ''' </summary>
    ''' <remarks>
    ''' This class is intended to be used by XmlSerializable classes as
    ''' serializable object.
    ''' </remarks>
    <Serializable,
    XmlType()> Public Class PathCollection
        ''' <summary>
        ''' Entries keep their order, and index 0 is the most recently added path.
        ''' </summary>
        Private _entries As New StringCollection()
        Private _maxEntries As Integer
        Private _defaultEntry As String

        ''' <summary>
        ''' Gets or sets a string collection to which the entries are added.
        ''' </summary>
        <XmlElement("Path")> Public Property Entries As StringCollection
            Get
                Return _entries
            End Get
            Set(ByVal value As StringCollection)
                ' XmlSerializer fills the collection through this property. Assigning Nothing
                ' makes the later Insert, Remove and GetBindingValues calls throw.
                _entries = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the maximum number of entries that are allowed.
        ''' </summary>
        <XmlAttribute()> Public Property MaxEntries As Int32
            Get
                Return _maxEntries
            End Get
            Set(ByVal value As Int32)
                ' No check is made here. A value of zero or less empties the collection after
                ' every Insert.
                _maxEntries = value
            End Set
        End Property

        ''' <summary>
        ''' The default entry that is included by calling <see cref="GetBindingValues()"/>.
        ''' </summary>
        <XmlIgnore()> _
        Public Property DefaultEntry As String
            Get
                ' DefaultEntry is not serialized, so it must be set again after deserialization.
                Return _defaultEntry
            End Get
            Set(ByVal value As String)
                _defaultEntry = value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PathCollection" /> class.
        ''' </summary>
        ''' <remarks>
        ''' Sets the maximum number of entries to a default of five.
        ''' </remarks>
        Public Sub New()
            ' The parameterless constructor also serves XmlSerializer, which would keep the
            ' MaxEntries value from the XML.
            _maxEntries = 5
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PathCollection" /> class.
        ''' </summary>
        ''' <param name="maxEntries">The maximum number of entries that are allowed.</param>
        Public Sub New(ByVal maxEntries As Int32)
            _maxEntries = maxEntries
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PathCollection" /> class.
        ''' </summary>
        ''' <param name="maxEntries">The maximum number of entries that are allowed.</param>
        ''' <param name="defaultValue">The default value that is included by calling <see cref="GetBindingValues()"/>.</param>
        Public Sub New(ByVal maxEntries As Int32, ByVal defaultValue As String)
            _maxEntries = maxEntries
            _defaultEntry = defaultValue
        End Sub

        ''' <summary>
        ''' Inserts a new item at the specified index.
        ''' </summary>
        ''' <param name="index">The zero-based index at which <paramref name="item"/> should be inserted.</param>
        ''' <param name="item">The string to be inserted into this string collection.</param>
        ''' <remarks>
        ''' If <paramref name="item"/> is already within the collection, the previous item is
        ''' removed and the item is inserted at the specified position. If insertion to the
        ''' specified position would exceed the maximum size, the last item is removed.
        ''' </remarks>
        Public Sub Insert(ByVal index As Int32, ByVal item As String)
            ' An empty item is rejected here as well, with ArgumentNullException.
            If (String.IsNullOrEmpty(item)) Then
                Throw New ArgumentNullException("item")
            End If

            ' StringCollection compares with ordinal, case-sensitive equality, so paths that
            ' differ only in case are kept as separate entries.
            Dim i As Int32 = _entries.IndexOf(item)
            ' An item that is already first stays first whatever index is requested.
            If (i = 0) Then
                Exit Sub
            End If

            If (i >= 0) Then
                ' Removing first shifts the later entries, so index applies to the list without
                ' the old occurrence.
                _entries.Remove(item)
            End If

            ' An index past the end appends instead of throwing. A negative index still throws
            ' ArgumentOutOfRangeException.
            If (index <= _entries.Count) Then
                _entries.Insert(index, item)
            Else
                _entries.Add(item)
            End If

            ' Trimming starts at the end, which drops the oldest entries. Example: with MaxEntries
            ' 5 and 5 entries, adding a new path removes the fifth.
            If (_entries.Count > _maxEntries) Then
                While (_entries.Count > _maxEntries)
                    _entries.RemoveAt(_entries.Count - 1)
                End While
            End If
        End Sub

        ''' <summary>
        ''' Inserts the <paramref name="item"/> at the first position of the collection.
        ''' </summary>
        ''' <param name="item">The item to be added.</param>
        ''' <remarks>
        ''' If the <paramref name="item"/> is already part of the collection, it is
        ''' at first removed and then inserted at the first position.
        ''' </remarks>
        Public Sub Add(ByVal item As String)
            ' Unlike Insert, an empty or Nothing item is ignored silently.
            If (String.IsNullOrEmpty(item)) Then
                Exit Sub
            End If
            Me.Insert(0, item)
        End Sub

        ''' <summary>
        ''' Removes the first occurence of a specified <paramref name="item"/> from the collection.
        ''' </summary>
        ''' <param name="item">The item to be removed.</param>
        Public Sub Remove(ByVal item As String)
            ' Nothing happens if the item is not present. The match is case-sensitive.
            _entries.Remove(item)
        End Sub

        ''' <summary>
        ''' Gets an enumerable of current entries, which might be used as data source for a 
        ''' databinding target.
        ''' </summary>
        ''' <returns>
        ''' An array of the current entries or an empty <see cref="IEnumerable{T}"/> instance if
        ''' the collection contains no entries.
        ''' </returns>
        ''' <remarks>
        ''' In case a <see cref="DefaultEntry"/> was specified, this method additionally returns
        ''' the value of the <see cref="DefaultEntry"></see> property concatenated at the end of
        ''' the enumeration.
        ''' </remarks>
        Public Function GetBindingValues() As IEnumerable(Of String)
            Dim i As Int32 = _entries.Count
            Dim j As Int32 = If(_defaultEntry Is Nothing, 0, 1)
            ' Example: 3 entries plus a default give 4 slots, with the default last. With no
            ' entries and no default, the upper bound is -1, which gives an empty array.
            Dim array(i + j - 1) As String
            _entries.CopyTo(array, 0)
            If Not _defaultEntry Is Nothing Then
                ' The default is added even if it already appears among the entries.
                array(array.Length - 1) = _defaultEntry
            End If
            Return array
        End Function
    End Class
End Namespace
