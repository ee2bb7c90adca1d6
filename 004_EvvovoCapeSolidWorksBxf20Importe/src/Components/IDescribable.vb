' Three read-only display strings identifying an item: an id, a type name and a name.
Namespace Components
Public Interface IDescribable
    ReadOnly Property DisplayId As String
    ReadOnly Property DisplayTypeName As String
    ReadOnly Property DisplayName As String
End Interface
End Namespace
