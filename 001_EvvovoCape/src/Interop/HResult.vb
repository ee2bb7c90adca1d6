' Integer result codes: zero for Ok, one for False.
Namespace Interop
Public Enum HResult As Integer
    Ok = 0
    [False] = 1
End Enum
End Namespace
