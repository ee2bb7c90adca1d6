Imports Evvovo.Cape.Util

Namespace Util
    ''' <summary>
    ''' Math utilities.
    ''' </summary>
    Public NotInheritable Class MathUtils

#Region "Constructors"

        ''' <summary>
        ''' Prevent from creating a instance.
        ''' </summary>
        Private Sub New()
        End Sub

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Converts radian to degree.
        ''' </summary>
        ''' <param name="value">Value in radians to be converted to degree.</param>
        ''' <returns>Value in degrees.</returns>
        Public Shared Function RadianToDegree(ByVal value As Double) As Double
            ' Example: Math.PI radians gives 180 degrees. The result is not wrapped into any
            ' range, so 3 * Math.PI gives 540.
            Return value * 180 / Math.PI
        End Function

        ''' <summary>
        ''' Converts degree to radian.
        ''' </summary>
        ''' <param name="degree">The value in degrees.</param>
        ''' <returns>Value in radians.</returns>
        Public Shared Function DegreeToRadian(ByVal degree As Double) As Double
            ' Example: 90 degrees gives Math.PI / 2, about 1.5708. Values outside 0 to 360 are
            ' converted as they are.
            Return degree * Math.PI / 180
        End Function

        ''' <summary>
        ''' The tolerance is inclusive and absolute, not relative to the size of the values.
        ''' Example: 0.1 + 0.2 against 0.3 with 1e-9 is True. A NaN on either side always gives
        ''' False.
        ''' </summary>
        Public Shared Function NumberEquals(ByVal value1 As Double, ByVal value2 As Double, ByVal maxAcceptableDifference As Double) As Boolean
            Return Math.Abs(value1 - value2) <= maxAcceptableDifference
        End Function

        ''' <summary>
        ''' This is the Single overload. The subtraction is done in Single precision, so the
        ''' tolerance should match that precision.
        ''' </summary>
        Public Shared Function NumberEquals(ByVal value1 As Single, ByVal value2 As Single, ByVal maxAcceptableDifference As Single) As Boolean
            Return Math.Abs(value1 - value2) <= maxAcceptableDifference
        End Function

#End Region

    End Class
End Namespace
