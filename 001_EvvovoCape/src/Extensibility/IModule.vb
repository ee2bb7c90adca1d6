' Declares a module contract that exposes only a settable name.
Namespace Extensibility
Public Interface IModule
    Property Name As String
End Interface
End Namespace
