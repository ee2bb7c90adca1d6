' Choice between an edge's first point and its center point.
Namespace Util
Public Enum EdgePointType
    FirstPoint
    CenterPoint
End Enum
End Namespace
