Imports System.Globalization

Namespace Util
''' <summary>
''' An immutable point or vector in a plane, e.g. of a sketch.
''' </summary>
Public Structure Coordinates2D
    Implements IEquatable(Of Coordinates2D)

    ''' <summary>
    ''' Fixed at construction, so the equality and hash of a value never change.
    ''' </summary>
    Public ReadOnly X As Double
    Public ReadOnly Y As Double

    Public Sub New(x As Double, y As Double)
        Me.X = x
        Me.Y = y
    End Sub

    Public Overloads Function Equals(other As Coordinates2D) As Boolean Implements IEquatable(Of Coordinates2D).Equals
        ' Compares exactly, with no tolerance, so values from different arithmetic may differ in a
        ' last bit and be unequal; a coordinate that is NaN makes a point unequal even to itself.
        Return X = other.X AndAlso Y = other.Y
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is Coordinates2D AndAlso Equals(DirectCast(obj, Coordinates2D))
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return X.GetHashCode() Xor (Y.GetHashCode() * 397)
    End Function

    Public Overrides Function ToString() As String
        ' The invariant culture keeps dot notation, e.g. (1.5, -2) gives "1.5 -2" on any machine.
        Return String.Format(CultureInfo.InvariantCulture, "{0} {1}", X, Y)
    End Function
End Structure
End Namespace
