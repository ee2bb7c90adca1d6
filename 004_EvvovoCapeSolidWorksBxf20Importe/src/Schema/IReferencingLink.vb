' Link resolved within an import context to either a component instance or a machining component.
Namespace Schema
Public Interface IReferencingLink
    Function GetImportInstance(ctx As ImportContext) As Components.IComponentInstance
    Function GetMachiningInstance(ctx As ImportContext) As Components.IMachiningComponent
End Interface
End Namespace
