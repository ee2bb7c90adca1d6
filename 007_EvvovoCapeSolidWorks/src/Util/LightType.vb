' Light kinds numbered 1 to 4, with Unknown as the zero default.
Namespace Util
Public Enum LightType
    Unknown = 0
    Ambient = 1
    Spot = 2
    Point = 3
    Directional = 4
End Enum
End Namespace
