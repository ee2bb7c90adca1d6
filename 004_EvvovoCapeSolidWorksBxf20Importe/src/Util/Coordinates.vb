' Provides an immutable three-component point or vector used as an ISolidPoint. Values come from
' three numbers, a length-3 array, SolidWorks math points or vectors, or text parsed with
' invariant culture. All equality paths, including the operators, go through
' BxfMathUtils.PointEquals. The ISolidPoint Offset members throw instead of changing the value.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports SolidWorks.Interop.sldworks

Namespace Util
Public Structure Coordinates
    Implements ISolidPoint
    Implements IEquatable(Of ISolidPoint)

    Public ReadOnly X As Double
    Public ReadOnly Y As Double
    Public ReadOnly Z As Double

#Region "Static Members"

    Public Shared ReadOnly Zero As Coordinates = New Coordinates(0, 0, 0)
    Public Shared ReadOnly OrientX As Coordinates = New Coordinates(1, 0, 0)
    Public Shared ReadOnly OrientXNegative As Coordinates = New Coordinates(-1, 0, 0)
    Public Shared ReadOnly OrientY As Coordinates = New Coordinates(0, 1, 0)
    Public Shared ReadOnly OrientYNegative As Coordinates = New Coordinates(0, -1, 0)
    Public Shared ReadOnly OrientZ As Coordinates = New Coordinates(0, 0, 1)
    Public Shared ReadOnly OrientZNegative As Coordinates = New Coordinates(0, 0, -1)

#End Region


    ''' <summary>
    ''' Matches three numbers separated by exactly one space, with optional surrounding whitespace.
    ''' Each number has an optional sign, an integer part without leading zeros, a fraction and an
    ''' exponent, all optional. Because the whole triple is optional, blank or whitespace-only text
    ''' also matches, with group 1 unsuccessful.
    ''' </summary>
    Private Shared ReadOnly _vectorFormat As Regex = New Regex("^\s*(((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?) ((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?) ((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Compiled Or RegexOptions.CultureInvariant)

    Public Sub New(x As Double, y As Double, z As Double)
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

    ''' <summary>
    ''' The array must have exactly three entries, in X, Y, Z order.
    ''' </summary>
    Public Sub New(arrayData As Double())
        If arrayData Is Nothing Then Throw New ArgumentNullException(NameOf(arrayData))
        If arrayData.Length <> 3 Then Throw New ArgumentException("Array is no coordinates array.", NameOf(arrayData))
        Me.X = arrayData(0)
        Me.Y = arrayData(1)
        Me.Z = arrayData(2)
    End Sub

    Public Function ToArray() As Double() Implements ISolidPoint.ToArray
        Return New Double() {X, Y, Z}
    End Function


    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", X, Y, Z)
    End Function

    ''' <summary>
    ''' Parsing "1.5 -2 3e2" gives (1.5, -2, 300), and whitespace-only text gives Zero. A token can
    ''' match empty, as in "1 2 ", where the third number is blank. TryParse then fails and the
    ''' exception below is thrown, as it is for text such as "01 2 3" that does not match.
    ''' </summary>
    Public Shared Function Parse(value As String) As Coordinates
        If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
        Dim match = _vectorFormat.Match(value)
        If match.Success Then
            If match.Groups(1).Success Then
                Dim x, y, z As Double
                If Double.TryParse(match.Groups(2).Value, NumberStyles.Float, CultureInfo.InvariantCulture, x) AndAlso
                   Double.TryParse(match.Groups(3).Value, NumberStyles.Float, CultureInfo.InvariantCulture, y) AndAlso
                   Double.TryParse(match.Groups(4).Value, NumberStyles.Float, CultureInfo.InvariantCulture, z) Then
                    Return New Coordinates(x, y, z)
                End If
            Else
                Return Zero
            End If
        End If
        Throw New InvalidOperationException(String.Format(CultureInfo.CurrentUICulture, "Invalid vector value '{0}'.", value))
    End Function

    ''' <summary>
    ''' ArrayData must be a Double array of length 3, or the array constructor throws.
    ''' </summary>
    Public Shared Function Create(ByVal point As IMathPoint) As Coordinates
        If point Is Nothing Then Throw New ArgumentNullException(NameOf(point))
        Return New Coordinates(DirectCast(point.ArrayData, Double()))
    End Function

    Public Shared Function Create(ByVal vector As IMathVector) As Coordinates
        If vector Is Nothing Then Throw New ArgumentNullException(NameOf(vector))
        Return New Coordinates(DirectCast(vector.ArrayData, Double()))
    End Function


    ''' <summary>
    ''' Projects onto the XZ plane by zeroing Y, so (1, 2, 3) becomes (1, 0, 3).
    ''' </summary>
    Public Function ToBase() As Coordinates
        Return New Coordinates(X, 0, Z)
    End Function

    Public Function Invert() As Coordinates
        Return New Coordinates(X * -1, Y * -1, Z * -1)
    End Function

    ''' <summary>
    ''' Only a boxed Coordinates can be equal here. Any other ISolidPoint passed as Object returns
    ''' False, even though the ISolidPoint overload would compare it.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is Coordinates Then
            Return Equals(DirectCast(DirectCast(obj, Coordinates), ISolidPoint))
        Else
            Return False
        End If
    End Function

    Public Overloads Function Equals(other As ISolidPoint) As Boolean Implements IEquatable(Of ISolidPoint).Equals
        If other Is Nothing Then Return False
        Return BxfMathUtils.PointEquals(X, Y, Z, other.X, other.Y, other.Z)
    End Function

    Public Overloads Function Equals(x As Double, y As Double, z As Double) As Boolean
        Return BxfMathUtils.PointEquals(Me.X, Me.Y, Me.Z, x, y, z)
    End Function

    ''' <summary>
    ''' Compares against the first three entries of the array returned by the vertex's GetPoint.
    ''' </summary>
    Public Overloads Function Equals(vertex As IVertex) As Boolean
        If vertex Is Nothing Then Return False
        Dim pos As Double() = DirectCast(vertex.GetPoint(), Double())
        Return Equals(pos(0), pos(1), pos(2))
    End Function

    ''' <summary>
    ''' The operators use the same PointEquals comparison as Equals, so = and Equals always agree.
    ''' </summary>
    Public Shared Operator =(value1 As Coordinates, value2 As Coordinates) As Boolean
        Return value1.Equals(DirectCast(value2, ISolidPoint))
    End Operator

    Public Shared Operator <>(value1 As Coordinates, value2 As Coordinates) As Boolean
        Return Not value1.Equals(DirectCast(value2, ISolidPoint))
    End Operator


    ''' <summary>
    ''' Offset is reachable only through ISolidPoint and throws, so the fields never change after
    ''' construction.
    ''' </summary>
    Private Sub Offset(point As ISolidPoint) Implements ISolidPoint.Offset
        Throw New NotSupportedException("Cannot offset this point. Create a new point instead.")
    End Sub

    Private Sub Offset(x As Double, y As Double, z As Double) Implements ISolidPoint.Offset
        Throw New NotSupportedException("Cannot offset this point. Create a new point instead.")
    End Sub

    ''' <summary>
    ''' These private properties satisfy ISolidPoint, while the public read-only fields keep the
    ''' names X, Y and Z.
    ''' </summary>
    Private ReadOnly Property X1 As Double Implements ISolidPoint.X
        Get
            Return Me.X
        End Get
    End Property

    Private ReadOnly Property Y1 As Double Implements ISolidPoint.Y
        Get
            Return Me.Y
        End Get
    End Property

    Private ReadOnly Property Z1 As Double Implements ISolidPoint.Z
        Get
            Return Me.Z
        End Get
    End Property

End Structure
End Namespace
