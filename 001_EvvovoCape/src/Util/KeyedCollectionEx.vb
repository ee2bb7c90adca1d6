Namespace Util
''' <summary>
''' Extends the <see cref="System.Collections.ObjectModel.KeyedCollection(Of TKey, TItem)"/>
''' class by providing a <see cref="TryGetValue"/> method and extends the
''' interface by implementing the <see cref="AddRange"/> method.
''' </summary>
Public MustInherit Class KeyedCollectionEx(Of TKey, TItem)
    Inherits ObjectModel.KeyedCollection(Of TKey, TItem)

    Protected Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Adds the items to the <see cref="KeyedCollection(Of TKey, TItem)"></see>.
    ''' </summary>
    ''' <param name="items">The items.</param>
    ''' <exception cref="ArgumentNullException"><paramref name="items" /> is <c>null</c>.</exception>
    Public Sub AddRange(ByVal items As IEnumerable(Of TItem))
        If items Is Nothing Then
            Throw New ArgumentNullException("items")
        End If
        For Each item As TItem In items

            ' MyBase.Add throws on a duplicate key. Items added before the duplicate stay in the
            ' collection.
            MyBase.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Gets the element with the specified key.
    ''' </summary>
    ''' <param name="key">The key to locate.</param>
    ''' <param name="value"> When this method returns, contains the main object that has the specified key, if the key is found; otherwise, the <em>default</em> for the type of the <paramref name="value" /> parameter.
    ''' This parameter is passed uninitialized.</param>
    ''' <returns>
    ''' <c>true</c> if the main object that implements <see cref="KeyedCollectionEx(Of TKey, TItem)"/> contains an element with the specified key; otherwise, <c>false</c>.
    ''' </returns>
    ''' <exception cref="ArgumentNullException"><paramref name="key" /> is null.</exception>
    Public Shadows Function TryGetValue(ByVal key As TKey, <Runtime.InteropServices.Out()> ByRef value As TItem) As Boolean
        ' The base class builds its lookup dictionary only after the item count passes its
        ' creation threshold. Until then Dictionary is Nothing and the items are scanned.
        If Dictionary IsNot Nothing Then
            ' The dictionary throws ArgumentNullException for a null key.
            Return Dictionary.TryGetValue(key, value)
        End If

        For Each item As TItem In Me

            ' The scan compares keys with Object.Equals, so keys are compared the same way
            ' whichever path is taken.
            If [Equals](GetKeyForItem(item), key) Then
                value = item
                Return True
            End If
        Next
        ' When no item matches, value is set to the default of TItem.
        value = Nothing
        Return False
    End Function



End Class
End Namespace
