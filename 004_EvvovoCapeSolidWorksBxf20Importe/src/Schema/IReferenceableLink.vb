' Obsolete referencing link variant that also exposes a read-only id.
Namespace Schema
<Obsolete>
Public Interface IReferenceableLink
    Inherits IReferencingLink

    ReadOnly Property Id As String
End Interface
End Namespace
