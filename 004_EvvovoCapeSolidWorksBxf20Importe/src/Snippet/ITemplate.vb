' Realizes a covariant T for a given variant, resolving formulas through the resolver.
Namespace Snippet
Public Interface ITemplate(Of Out T)
    Function Realize(solver As IFunctionResolver, [variant] As String) As T
End Interface
End Namespace
