' Log severity for OnLog, ordered numerically from Debug (-1) up to Error (2), so levels can be
' compared by value.
Namespace Util
Public Enum MessageLevel
    Debug = -1
    Info = 0
    Warning = 1
    [Error] = 2
End Enum
End Namespace
