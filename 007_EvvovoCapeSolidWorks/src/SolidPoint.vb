''' <summary>
''' A point in 3D space; the wrappers of SolidWorks points derive from it and keep the base values
''' in step with the point they wrap.
''' </summary>
Public Class SolidPoint
    Implements ISolidPoint

    Private _x As Double
    Private _y As Double
    Private _z As Double

    Public Sub New()
    End Sub

    ''' <summary>
    ''' A point from the first three values (x, y, z); missing values stay 0.
    ''' </summary>
    Public Sub New(values As Double())
        If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))
        If values.Length > 0 Then _x = values(0)
        If values.Length > 1 Then _y = values(1)
        If values.Length > 2 Then _z = values(2)
    End Sub

    Public Overridable Property X As Double Implements ISolidPoint.X
        Get
            Return _x
        End Get
        Set(value As Double)
            _x = value
        End Set
    End Property

    Public Overridable Property Y As Double Implements ISolidPoint.Y
        Get
            Return _y
        End Get
        Set(value As Double)
            _y = value
        End Set
    End Property

    Public Overridable Property Z As Double Implements ISolidPoint.Z
        Get
            Return _z
        End Get
        Set(value As Double)
            _z = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the base value without going through an overridden property.
    ''' </summary>
    Protected Sub SetX(value As Double)
        _x = value
    End Sub

    Protected Sub SetY(value As Double)
        _y = value
    End Sub

    Protected Sub SetZ(value As Double)
        _z = value
    End Sub

    Public Sub Offset(x As Double, y As Double, z As Double) Implements ISolidPoint.Offset
        Me.X += x
        Me.Y += y
        Me.Z += z
    End Sub

    Public Sub Offset(point As ISolidPoint) Implements ISolidPoint.Offset
        If point Is Nothing Then Throw New ArgumentNullException(NameOf(point))
        Offset(point.X, point.Y, point.Z)
    End Sub

    Public Function ToArray() As Double() Implements ISolidPoint.ToArray
        Return {X, Y, Z}
    End Function
End Class
