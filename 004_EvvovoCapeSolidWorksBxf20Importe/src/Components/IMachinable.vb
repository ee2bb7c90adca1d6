Namespace Components
''' <summary>
''' Marks what machinings are applied to: components and geometry parts.
''' </summary>
Public Interface IMachinable
End Interface
End Namespace
