' Evaluates a formula string to a numeric double value.
Namespace Snippet
Public Interface IFunctionResolver
    Function Resolve(formula As String) As Double
End Interface
End Namespace
