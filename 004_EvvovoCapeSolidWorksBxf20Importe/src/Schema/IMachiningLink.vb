Namespace Schema
''' <summary>
''' A link to a machining or machining group of the library.
''' </summary>
Public Interface IMachiningLink
    Inherits ITransformableReferencingLink
End Interface
End Namespace
