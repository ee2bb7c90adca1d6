' Item that exposes a variant name as a read-only string.
Namespace Snippet
Public Interface IFilterable
    ReadOnly Property [Variant] As String
End Interface
End Namespace
