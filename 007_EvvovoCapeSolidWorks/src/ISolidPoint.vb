''' <summary>
''' Both Offset overloads are Subs, so the point changes in place rather than returning a new point.
''' </summary>
Public Interface ISolidPoint
    Sub Offset(ByVal x As Double, ByVal y As Double, ByVal z As Double)
    Sub Offset(ByVal point As ISolidPoint)
    Function ToArray() As Double()
End Interface
