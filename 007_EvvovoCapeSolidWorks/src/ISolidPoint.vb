''' <summary>
''' Point with read-only X, Y and Z coordinates that can be shifted by separate amounts or by
''' another point.
''' </summary>
Public Interface ISolidPoint
    ReadOnly Property X As Double
    ReadOnly Property Y As Double
    ReadOnly Property Z As Double
    Sub Offset(ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Sub Offset(ByVal point As ISolidPoint)
    Function ToArray() As Double()
End Interface
