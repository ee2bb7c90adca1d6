Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util

  ''' <summary>
  ''' Provides generic solid math methods.
  ''' </summary>
  Public NotInheritable Class SolidMath

    ''' <summary>
    ''' The 16 values are laid out as a 3x3 rotation, then translation X, Y, Z, then scale, then
    ''' three unused values. This gives identity rotation, no translation and scale 1.
    ''' </summary>
    Friend Shared ReadOnly DefaultTransformData As Double() =
      {1, 0, 0,
        0, 1, 0,
        0, 0, 1,
        0, 0, 0,
        1,
        0, 0, 0}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Converts radians to degrees.
    ''' </summary>
    ''' <param name="radians">The radians value to convert.</param>
    <Obsolete("Use Evvovo.Cape.Util.MathUtils.RadianToDegree() instead.")>
    Public Shared Function RadianToDegree(radians As Double) As Double
      Return Cape.Util.MathUtils.RadianToDegree(radians)
    End Function

    ''' <summary>
    ''' Converts degrees to radians.
    ''' </summary>
    ''' <param name="degree">The degree value to convert.</param>
    <Obsolete("Use Evvovo.Cape.Util.MathUtils.DegreeToRadian() instead.")>
    Public Shared Function DegreeToRadian(degree As Double) As Double
      Return Cape.Util.MathUtils.DegreeToRadian(degree)
    End Function

    <Obsolete("Use Evvovo.Cape.Util.MathUtils.NumberEquals() instead.")>
    Public Shared Function NumberEquals(value1 As Double, value2 As Double, maxAcceptableDifference As Double) As Boolean
      Return Cape.Util.MathUtils.NumberEquals(value1, value2, maxAcceptableDifference)
    End Function

    <Obsolete("Use Evvovo.Cape.Util.MathUtils.NumberEquals() instead.")>
    Public Shared Function NumberEquals(value1 As Single, value2 As Single, maxAcceptableDifference As Single) As Boolean
      Return Cape.Util.MathUtils.NumberEquals(value1, value2, maxAcceptableDifference)
    End Function

    ''' <summary>
    ''' Returns the intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </summary>
    ''' <param name="pointX11">The vector 1 point 1 x coordinate.</param>
    ''' <param name="pointY11">The vector 1 point 1 y coordinate.</param>
    ''' <param name="pointX12">The vector 1 point 2 x coordinate.</param>
    ''' <param name="pointY12">The vector 1 point 2 y coordinate.</param>
    ''' <param name="pointX21">The vector 2 point 1 x coordinate.</param>
    ''' <param name="pointY21">The vector 2 point 1 y coordinate.</param>
    ''' <param name="pointX22">The vector 2 point 2 x coordinate.</param>
    ''' <param name="pointY22">The vector 2 point 2 y coordinate.</param>
    ''' <returns>
    ''' The intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </returns>
    Public Shared Function GetVectorIntersection(pointX11 As Double, pointY11 As Double,
                                                 pointX12 As Double, pointY12 As Double,
                                                 pointX21 As Double, pointY21 As Double,
                                                 pointX22 As Double, pointY22 As Double) _
                                                 As SolidPoint
      ' Both lines are treated as unbounded through their point pairs, so the result may lie
      ' outside either segment.
      Dim m1 As Double
      Dim m2 As Double

      ' Calculate slope m1
      If Not pointX11 = pointX12 Then
        m1 = (pointY12 - pointY11) / (pointX12 - pointX11)
      Else
        ' Equal X coordinates, including two coincident points, mark a vertical line as positive
        ' infinity. The sign is always the same, so two vertical lines compare equal below.
        m1 = Double.PositiveInfinity
      End If

      ' Calculate slope m2
      If Not pointX21 = pointX22 Then
        m2 = (pointY22 - pointY21) / (pointX22 - pointX21)
      Else
        m2 = Double.PositiveInfinity
      End If

      ' Return nothing if both vectors are parallel.
      If m1 = m2 Then
        ' Only exactly equal slopes count as parallel, and this includes two vertical lines and
        ' collinear lines. Nearly parallel lines give a distant point rather than Nothing.
        Return Nothing
      End If

      ' Calculate intersection point
      Dim intersectionPoint As New SolidPoint
      If m1 <> Double.PositiveInfinity AndAlso
          m2 <> Double.PositiveInfinity Then

        ' Example: (0,0)-(2,2) gives m1 = 1 and (0,2)-(2,0) gives m2 = -1. Then X = (0 - 0 + 2 -
        ' 0) / 2 = 1 and Y = 1 * (-1 * 0 + 2 - 0) / 2 + 0 = 1, so the point is (1, 1).
        intersectionPoint.X = ((m1 * pointX11 - m2 * pointX21 + pointY21 - pointY11) /
                                (m1 - m2))
        intersectionPoint.Y = (m1 * (m2 * (pointX11 - pointX21) + pointY21 - pointY11) /
                                (m1 - m2) + pointY11)
      Else
        If Double.IsInfinity(m1) Then
          ' The first line is vertical, so X is taken from it and Y comes from the second line's
          ' equation.
          intersectionPoint.X = pointX11
          intersectionPoint.Y = m2 * (pointX11 - pointX21) + pointY21
        ElseIf Double.IsInfinity(m2) Then
          ' The second line is vertical, so pointX22 equals pointX21 here. Example: the first line
          ' (0,0)-(2,2) with x = 3 gives (3, 3).
          intersectionPoint.X = pointX22
          intersectionPoint.Y = m1 * (pointX22 - pointX11) + pointY11
        End If
      End If

      Return intersectionPoint

    End Function

    ''' <summary>
    ''' Returns the intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </summary>
    ''' <param name="point11">The vector 1 point 1.</param>
    ''' <param name="point12">The vector 1 point 2.</param>
    ''' <param name="point21">The vector 2 point 1.</param>
    ''' <param name="point22">The vector 2 point 2.</param>
    ''' <returns>
    ''' The intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </returns>
    Public Shared Function GetVectorIntersection(point11 As ISketchPoint,
                                                 point12 As ISketchPoint,
                                                 point21 As ISketchPoint,
                                                 point22 As ISketchPoint) _
                                                 As SolidPoint
      ' Only X and Y are used; Z coordinates are ignored.
      Return GetVectorIntersection(point11.X, point11.Y,
                                   point12.X, point12.Y,
                                   point21.X, point21.Y,
                                   point22.X, point22.Y)
    End Function

    ''' <summary>
    ''' Returns the intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </summary>
    ''' <param name="line1">The first line defining vector 1.</param>
    ''' <param name="line2">The second line defining vector 2.</param>
    ''' <returns>
    ''' The intersection point of two vectors or Nothing if vectors do both lag parallel.
    ''' </returns>
    Public Shared Function GetVectorIntersection(line1 As ISketchLine,
                                                 line2 As ISketchLine) _
                                                 As SolidPoint

      Return GetVectorIntersection(CType(line1.GetStartPoint2(), SketchPoint),
                                   CType(line1.GetEndPoint2(), SketchPoint),
                                   CType(line2.GetStartPoint2(), SketchPoint),
                                   CType(line2.GetEndPoint2(), SketchPoint))

    End Function

    ''' <summary>
    ''' Checks if two <see cref="MathVector"/> objects are equal.
    ''' </summary>
    ''' <param name="vector1">The first <see cref="MathVector"/> object.</param>
    ''' <param name="vector2">The second <see cref="MathVector"/> object.</param>
    ''' <returns>Indicates whether both vector objects are identical.</returns>
    Public Shared Function VectorEquals(vector1 As MathVector,
                                        vector2 As MathVector) As Boolean

      ' http://help.solidworks.com/2016/English/api/swconst/SolidWorks.Interop.sldworks~SolidWorks.Interop.sldworks.IMathVector~ArrayData.html

      Const tolerance As Double = 0.00000001
      ' Only the first three values of ArrayData are compared, each within a tolerance of 1e-8.
      Dim vecData1 = CType(vector1.ArrayData, Double())
      Dim vecData2 = CType(vector2.ArrayData, Double())

      Return Cape.Util.MathUtils.NumberEquals(vecData1(0), vecData2(0), tolerance) AndAlso
             Cape.Util.MathUtils.NumberEquals(vecData1(1), vecData2(1), tolerance) AndAlso
             Cape.Util.MathUtils.NumberEquals(vecData1(2), vecData2(2), tolerance)

    End Function

    ''' <summary>
    ''' Creates the base unity transform matrix.
    ''' </summary>
    ''' <param name="mathUtil">The math utility object.</param>
    Public Shared Function CreateStandardTransform(mathUtil As MathUtility) As MathTransform
      ' Each call builds a new transform from the shared identity data.
      Return CType(mathUtil.CreateTransform(DefaultTransformData), MathTransform)
    End Function

    ''' <summary>
    ''' Creates a translation transform matrix.
    ''' </summary>
    ''' <param name="mathUtil">The math utility object.</param>
    ''' <param name="x">The translation vector x-component.</param>
    ''' <param name="y">The translation vector y-component.</param>
    ''' <param name="z">The translation vector z-component.</param>
    Public Shared Function CreateTranslateTransform(mathUtil As MathUtility,
                                                    x As Double, y As Double, z As Double) As MathTransform

      ' Translation sits in values 10 to 12, while rotation stays identity and scale stays 1.
      ' Example: x = 0.1 moves a point at the origin to (0.1, 0, 0).
      Return CType(mathUtil.CreateTransform(
      {
        1, 0, 0,
        0, 1, 0,
        0, 0, 1,
        x, y, z,
        1,
        0, 0, 0
      }
          ), MathTransform)
    End Function

    ''' <summary>
    ''' Creates a scale transform matrix.
    ''' </summary>
    ''' <param name="mathUtil">The math utility object.</param>
    ''' <param name="scale">The scale factor.</param>
    Public Shared Function CreateScaleTransform(mathUtil As MathUtility,
                                                scale As Double) As MathTransform
      ' Scale is the 13th value and is the same for all axes, so 2 doubles distances from the
      ' origin.
      Return CType(mathUtil.CreateTransform(
      {
        1, 0, 0,
        0, 1, 0,
        0, 0, 1,
        0, 0, 0,
        scale,
        0, 0, 0
      }
          ), MathTransform)
    End Function

    ''' <summary>
    ''' Converts the <see cref="IRotation"/> to an <see cref="IMathTransform"/> instance.
    ''' </summary>
    ''' <param name="mathUtil">The math utility object.</param>
    ''' <param name="rotation">The rotation settings object.</param>
    Public Shared Function ToTransform(mathUtil As MathUtility,
                                       rotation As IRotation) As IMathTransform
      ' Rotates about the origin. The temporary point is released here, and the returned transform
      ' belongs to the caller.
      Dim point = CType(mathUtil.CreatePoint({0.0, 0.0, 0.0}), MathPoint)
      Dim ret = ToTransform(mathUtil, point, rotation)
      Marshal.ReleaseComObject(point)
      Return ret
    End Function

    ''' <summary>
    ''' Converts the <see cref="IRotation"/> to an <see cref="IMathTransform"/> instance.
    ''' </summary>
    ''' <param name="mathUtil">The math utility object.</param>
    ''' <param name="rotation">The rotation settings object.</param>
    Public Shared Function ToTransform(mathUtil As MathUtility,
                                       rotationPoint As IMathPoint,
                                       rotation As IRotation) As IMathTransform

      ' Rotation about x
      Dim vector1 = CType(mathUtil.CreateVector({1.0, 0.0, 0.0}), MathVector)
      ' Each angle is read in degrees, converted and negated; for example, AngleX = 90 gives -π/2.
      ' A Nothing rotation gives zero angles and therefore no rotation.
      Dim transform1 = CType(mathUtil.CreateTransformRotateAxis(
        rotationPoint, vector1,
        If(rotation IsNot Nothing, -Cape.Util.MathUtils.DegreeToRadian(rotation.AngleX), 0.0)), MathTransform)

      ' Rotation about y
      Dim vector2 = CType(mathUtil.CreateVector({0.0, 1.0, 0.0}), MathVector)
      Dim transform2 = CType(mathUtil.CreateTransformRotateAxis(
        rotationPoint, vector2,
        If(rotation IsNot Nothing, -Cape.Util.MathUtils.DegreeToRadian(rotation.AngleY), 0.0)), MathTransform)

      ' Rotation about z
      Dim vector3 = CType(mathUtil.CreateVector({0.0, 0.0, 1.0}), MathVector)
      Dim transform3 = CType(mathUtil.CreateTransformRotateAxis(
        rotationPoint, vector3,
        If(rotation IsNot Nothing, -Cape.Util.MathUtils.DegreeToRadian(rotation.AngleZ), 0.0)), MathTransform)

      ' Compose transformation matrix
      Dim tm = CType(transform3.Multiply(transform2), MathTransform)
      ' Composed as Z times Y, then times X. Rotations do not commute, so changing this order
      ' changes the result when more than one angle is non-zero.
      Dim transformMatrix = CType(tm.Multiply(transform1), MathTransform)

      ' Intermediate COM objects are released here. Only the composed transform is returned, and
      ' the caller must release it.
      Marshal.ReleaseComObject(tm)
      Marshal.ReleaseComObject(transform3)
      Marshal.ReleaseComObject(transform2)
      Marshal.ReleaseComObject(transform1)
      Marshal.ReleaseComObject(vector3)
      Marshal.ReleaseComObject(vector2)
      Marshal.ReleaseComObject(vector1)

      Return transformMatrix

    End Function

  End Class

End Namespace
