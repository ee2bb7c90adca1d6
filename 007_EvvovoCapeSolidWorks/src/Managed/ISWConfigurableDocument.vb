Namespace Managed
''' <summary>
''' A document that has configurations: parts and assemblies.
''' </summary>
Public Interface ISWConfigurableDocument
    Inherits ISWDocument
End Interface
End Namespace
