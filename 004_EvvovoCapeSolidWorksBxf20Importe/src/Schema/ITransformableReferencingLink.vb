Namespace Schema
''' <summary>
''' A link to a library item by its id that also places the item.
''' </summary>
Public Interface ITransformableReferencingLink
    Inherits IReferencingLink, ITransformableLink

    ReadOnly Property ReferenceId As String
End Interface
End Namespace
