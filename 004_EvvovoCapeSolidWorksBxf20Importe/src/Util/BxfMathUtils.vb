Imports System.Globalization
Imports System.Text.RegularExpressions

Imports Evvovo.Cape
Imports Evvovo.Cape.Interop
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports SolidWorks.Interop.sldworks
Imports Evvovo.Cape.Util

Namespace Util

    ''' <summary>
    ''' SWX math helper functions.
    ''' </summary>
    ''' <remarks>
    ''' http://help.solidworks.com/2012/english/api/sldworksapi/Math_Utility_Object_Type.htm
    ''' </remarks>
    Public NotInheritable Class BxfMathUtils

        ''' <summary>
        ''' Computed once when the type loads, so a later change to CompareRoundingDigits is not
        ''' seen. For example, 4 digits gives a tolerance of 10^-4 = 0.0001.
        ''' </summary>
        Private Shared ReadOnly _maxDifference As Double = Math.Pow(10, -1 * My.Settings.CompareRoundingDigits)

        ''' <summary>
        ''' Only shared members are exposed, so the class is never instantiated.
        ''' </summary>
        Private Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Every tolerant comparison in this class goes through here, so all of them use the same
        ''' _maxDifference.
        ''' </summary>
        Public Overloads Shared Function NumberEquals(value1 As Double, value2 As Double) As Boolean
            Return MathUtils.NumberEquals(value1, value2, _maxDifference)
        End Function

        ''' <summary>
        ''' Each axis is checked on its own, not by distance. With a tolerance of 0.0001, points
        ''' that differ by 0.0001 on every axis can match even though they are about 0.00017 apart.
        ''' </summary>
        Public Overloads Shared Function PointEquals(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double) As Boolean
            Return NumberEquals(x1, x2) AndAlso NumberEquals(y1, y2) AndAlso NumberEquals(z1, z2)
        End Function

        Public Overloads Shared Function PointEquals(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Boolean
            Return NumberEquals(x1, x2) AndAlso NumberEquals(y1, y2)
        End Function

        ''' <summary>
        ''' Both arrays must hold exactly three values, so 2D arrays are rejected rather than
        ''' padded.
        ''' </summary>
        Public Overloads Shared Function PointEquals(coords1() As Double, coords2() As Double) As Boolean
            If (coords1 Is Nothing) Then Throw New ArgumentNullException("coords1")
            If (coords2 Is Nothing) Then Throw New ArgumentNullException("coords2")
            If (coords1.Length <> 3) Then Throw New ArgumentException("Not coordinates.", "coords1")
            If (coords2.Length <> 3) Then Throw New ArgumentException("Not coordinates.", "coords2")

            Return PointEquals(coords1(0), coords1(1), coords1(2), coords2(0), coords2(1), coords2(2))
        End Function

        ''' <summary>
        ''' ArrayData must hold exactly three values, or the array overload of PointEquals throws
        ''' ArgumentException.
        ''' </summary>
        Friend Overloads Shared Function VectorEquals(vector1 As IMathVector, vector2 As IMathVector) As Boolean
            If (vector1 Is Nothing) Then Throw New ArgumentNullException("vector1")
            If (vector2 Is Nothing) Then Throw New ArgumentNullException("vector2")

            Dim coords1() As Double = vector1.ArrayData
            Dim coords2() As Double = vector2.ArrayData

            Return PointEquals(coords1, coords2)
        End Function


        ''' <summary>
        ''' Compares two given direction vectors if they define the same orientation.
        ''' </summary>
        ''' <param name="vector1">A normalised direction vector.</param>
        ''' <param name="vector2">A normalised direction vector.</param>
        ''' <param name="outReversed">Output. Tells if the direction vectors are inverted. 
        ''' True, if <paramref name="vector1"/> and <paramref name="vector2"/> do not point into the same direction.
        ''' True, if <paramref name="vector1"/> and <paramref name="vector2"/> are scaled by -1.
        ''' False, otherwise.</param>
        ''' <returns>True, if the two vector point in the same direction. False, otherwise.</returns>
        Public Overloads Shared Function OrientationEquals(vector1 As IMathVector, vector2 As IMathVector, ByRef outReversed As Boolean) As Boolean
            ' Only equal or exactly opposite vectors return True. Vectors with the same direction
            ' but different lengths return False, so both inputs should be normalised. outReversed
            ' is set on every return path.
            If (vector1 Is Nothing) Then Throw New ArgumentNullException("vector1")
            If (vector2 Is Nothing) Then Throw New ArgumentNullException("vector2")

            If VectorEquals(vector1, vector2) Then
                outReversed = False
                Return True
            End If

            ' Scale returns a new vector. Finally releases it on every exit, including when
            ' VectorEquals throws.
            Dim reversed As IMathVector = vector2.Scale(-1)
            Try
                If VectorEquals(vector1, reversed) Then
                    outReversed = True
                    Return True
                End If

                outReversed = False
                Return False
            Finally
                Runtime.InteropServices.Marshal.ReleaseComObject(reversed)
            End Try
        End Function

        ''' <summary>
        ''' The plane's Z axis is ctx.OrientZ mapped through the plane transform. The caller owns
        ''' the returned normalised vector and must release it.
        ''' </summary>
        Public Shared Function GetPlaneNormal(ctx As SwxContext, plane As IRefPlane) As IMathVector
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (plane Is Nothing) Then Throw New ArgumentNullException("plane")

            Dim transform As IMathTransform = plane.Transform
            Dim zAxis As IMathVector = ctx.OrientZ.MultiplyTransform(transform)
            Dim result As IMathVector = zAxis.Normalise()
            ' Only the normalised copy is returned, so the intermediates are released here.
            Runtime.InteropServices.Marshal.ReleaseComObject(zAxis)
            Runtime.InteropServices.Marshal.ReleaseComObject(transform)

            Return result
        End Function

        ''' <summary>
        ''' The dot product of the point-to-corner vector with the unit normal is the point's
        ''' distance from the plane. For example, a point 0.002 off the plane gives 0.002 and
        ''' returns False.
        ''' </summary>
        Public Shared Function IsPointOnPlane(ctx As SwxContext, plane As IRefPlane, point As IMathPoint) As Boolean
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (plane Is Nothing) Then Throw New ArgumentNullException("plane")
            If (point Is Nothing) Then Throw New ArgumentNullException("point")

            Dim cornerPoints() As Object = plane.CornerPoints
            Dim cp1 As IMathVector = DirectCast(cornerPoints(0), IMathPoint).ConvertToVector()
            ' The first corner point has already been converted to cp1, so the rest of the array
            ' can be released.
            MarshalUtils.ReleaseComList(cornerPoints)
            Dim ptVector As IMathVector = point.ConvertToVector()
            Dim pvVector As IMathVector = cp1.Subtract(ptVector)
            Runtime.InteropServices.Marshal.ReleaseComObject(ptVector)
            Runtime.InteropServices.Marshal.ReleaseComObject(cp1)

            Dim zAxis As IMathVector = GetPlaneNormal(ctx, plane)

            Dim scalarProduct As Double = pvVector.Dot(zAxis)

            Dim isEqual As Boolean = NumberEquals(scalarProduct, 0)
            Runtime.InteropServices.Marshal.ReleaseComObject(pvVector)
            Runtime.InteropServices.Marshal.ReleaseComObject(zAxis)

            Return isEqual
        End Function

        ''' <summary>
        ''' Mapping the origin through the transform gives the transform's translation, which is the
        ''' root point.
        ''' </summary>
        Public Overloads Shared Function GetRootPoint(ctx As SwxContext, transform As IMathTransform) As Coordinates
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (transform Is Nothing) Then Throw New ArgumentNullException("transform")

            Dim result As IMathPoint = DirectCast(ctx.ZeroPoint.MultiplyTransform(transform), IMathPoint)
            Dim c As Coordinates = Coordinates.Create(result)
            Runtime.InteropServices.Marshal.ReleaseComObject(result)
            Return c
        End Function

        Public Overloads Shared Function GetRootPoint(ctx As SwxContext, componentTransform As IMathTransform, sketch As ISketch) As Coordinates
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (componentTransform Is Nothing) Then Throw New ArgumentNullException("componentTransform")
            If (sketch Is Nothing) Then Throw New ArgumentNullException("sketch")

            ' Released below, after the point has been mapped.
            Dim sketchTransform As MathTransform = sketch.ModelToSketchTransform
            Dim result As Coordinates = GetRootPoint(ctx, componentTransform, sketchTransform)
            Runtime.InteropServices.Marshal.ReleaseComObject(sketchTransform)
            Return result
        End Function

        ''' <summary>
        ''' The component transform is applied first and the sketch transform second. Swapping them
        ''' gives a different point.
        ''' </summary>
        Public Overloads Shared Function GetRootPoint(ctx As SwxContext, componentTransform As IMathTransform, sketchTransform As IMathTransform) As Coordinates
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (componentTransform Is Nothing) Then Throw New ArgumentNullException("componentTransform")
            If (sketchTransform Is Nothing) Then Throw New ArgumentNullException("sketchTransform")

            Dim p1 As IMathPoint = DirectCast(ctx.ZeroPoint.MultiplyTransform(componentTransform), IMathPoint)
            Dim p2 As IMathPoint = DirectCast(p1.MultiplyTransform(sketchTransform), IMathPoint)

            Runtime.InteropServices.Marshal.ReleaseComObject(p1)
            Dim result As Coordinates = Coordinates.Create(p2)
            Runtime.InteropServices.Marshal.ReleaseComObject(p2)

            Return result
        End Function

        ''' <summary>
        ''' Copies a transformation matrix.
        ''' </summary>
        ''' <param name="mathUtil">The swx math utility.</param>
        ''' <param name="transform">The transformation.</param>
        ''' <returns>A new transformation matrix equal to <paramref name="transform"/>.</returns>
        Public Shared Function CopyTransform(mathUtil As IMathUtility, transform As IMathTransform) As IMathTransform
            ' The caller owns the new transform. Releasing it later leaves the source transform
            ' usable.
            If (mathUtil Is Nothing) Then Throw New ArgumentNullException("mathUtil")
            If (transform Is Nothing) Then Throw New ArgumentNullException("transform")

            Dim arrayData As Double() = transform.ArrayData
            Dim result As IMathTransform = mathUtil.CreateTransform(arrayData)
            Return result
        End Function


        ''' <summary>
        ''' Joins multiple <see cref="Transformation"/>s to a single transformation.
        ''' </summary>
        ''' <param name="ctx">Current import context.</param>
        ''' <param name="parentTransform">The parent transformation matrix.</param>
        ''' <param name="transforms">The ordered transformations.</param>
        ''' <returns>A matrix that defines the transformation of all current transformations.</returns>
        ''' <remarks>
        ''' This method is the equivalent of the following VBA macro (with homogeneous transformation matrices).
        ''' Source: http://help.solidworks.com/2012/english/api/swconst/Transformation_and_Sketch.htm
        ''' 
        ''' Function composeMathTransforms(params() As Object) As Object
        ''' <para>' Summary: Pass in a series of math transforms and this function</para>
        ''' <para>' will combine them and return the composite.  Order is important.</para>
        ''' <para>' The first transform listed is the last transform applied on a point and</para>
        ''' <para>' the last transform listed is the first transform applied to a point.</para>
        ''' 
        ''' <para>Dim swApp As SldWorks.SldWorks</para>
        ''' <para>Set swApp = Application.SldWorks</para>
        ''' 
        ''' <para>Dim mathUtil As MathUtility</para>
        ''' <para>Set mathUtil = swApp.GetMathUtility</para>
        ''' 
        ''' <para>Dim composeTransform As MathTransform</para>
        ''' <para>Dim currTransform As MathTransform</para>
        ''' <para>Dim index As Integer</para>
        ''' 
        ''' <para>Set composeTransform = Nothing</para>
        ''' <para>For index = 0 To UBound(params)</para>
        ''' <para>   Set currTransform = params(index).MathTransform</para>
        ''' <para>   If composeTransform Is Nothing Then</para>
        ''' <para>      Set composeTransform = currTransform</para>
        ''' <para>   Else</para>
        ''' <para>      Set composeTransform = composeTransform.Multiply(currTransform)</para>
        ''' <para>      Set composeTransform = mathUtil.ComposeTransform(composeTransform.ArrayData)</para>
        ''' <para>   End If</para>
        ''' <para>Next index</para>
        ''' 
        ''' <para>Set composeMathTransforms = composeTransform</para>
        ''' End Function
        ''' </remarks>
        Public Shared Function JoinTransforms(ctx As ImportContext, parentTransform As IMathTransform, transforms As IEnumerable(Of Transformation)) As IMathTransform
            ' The product keeps the list order, with parentTransform multiplied last. A missing or
            ' empty list with no parent gives the identity. A result is always returned, and the
            ' caller owns it.
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")

            If (transforms IsNot Nothing) Then
                Dim result As IMathTransform = Nothing

                For Each trans As Transformation In transforms
                    Dim trn As IMathTransform = trans.CreateSwxTransform(ctx)
                    If (result IsNot Nothing) Then
                        ' Multiply creates a new transform, so both operands can be released here.
                        Dim combTransform As IMathTransform = result.Multiply(trn)
                        Runtime.InteropServices.Marshal.ReleaseComObject(result)
                        Runtime.InteropServices.Marshal.ReleaseComObject(trn)
                        result = combTransform
                    Else
                        result = trn
                    End If
                Next

                If (parentTransform IsNot Nothing) Then
                    If (result IsNot Nothing) Then
                        ' parentTransform belongs to the caller, so only the previous result is
                        ' released.
                        Dim combTransform As IMathTransform = result.Multiply(parentTransform)
                        Runtime.InteropServices.Marshal.ReleaseComObject(result)
                        result = combTransform
                    Else
                        ' The parent is copied so the caller can release the result without
                        ' freeing parentTransform.
                        result = CopyTransform(ctx.BxfContext.Math, parentTransform)
                    End If
                End If

                ' This is reached when the enumerable was empty and there was no parent.
                If (result Is Nothing) Then
                    result = SolidMath.CreateStandardTransform(ctx.BxfContext.Math)
                End If

                Return result
            ElseIf (parentTransform IsNot Nothing) Then
                Return CopyTransform(ctx.BxfContext.Math, parentTransform)
            End If

            Dim id As IMathTransform = SolidMath.CreateStandardTransform(ctx.BxfContext.Math)
            Return id
        End Function


        ''' <summary>
        ''' Creates a rotation transformation.
        ''' </summary>
        ''' <param name="mathUtil">The swx math utility.</param>
        ''' <param name="rotatePoint">The rotation point.</param>
        ''' <param name="axis">The rotation axis.</param>
        ''' <param name="angle">The rotation angle in radians.</param>
        ''' <returns>The rotation transformation.</returns>
        ''' <remarks>
        ''' http://help.solidworks.com/2012/English/api/sldworksapi/SOLIDWORKS.Interop.sldworks~SOLIDWORKS.Interop.sldworks.IMathUtility~CreateTransformRotateAxis.html
        ''' </remarks>
        Public Shared Function CreateRotateAxis(mathUtil As IMathUtility, rotatePoint As IMathPoint, axis As Coordinates, angle As Double) As IMathTransform
            ' axis goes to the API as it is, so it should be a direction. The angle is passed
            ' through unchanged.
            If (mathUtil Is Nothing) Then Throw New ArgumentNullException("mathUtil")
            If (rotatePoint Is Nothing) Then Throw New ArgumentNullException("rotatePoint")

            ' This temporary vector is only needed until CreateTransformRotateAxis has been
            ' called.
            Dim rotateAxis As IMathVector = mathUtil.CreateVector(axis.ToArray())

            Dim result As IMathTransform = mathUtil.CreateTransformRotateAxis(rotatePoint, rotateAxis, angle)

            Runtime.InteropServices.Marshal.ReleaseComObject(rotateAxis)
            Return result
        End Function

        ''' <summary>
        ''' Calculates the distance points of a BXF cutter.
        ''' </summary>
        ''' <param name="ctx">The SWX context.</param>
        ''' <param name="transform">The BXF transformation.</param>
        ''' <param name="orientation">The BXF direction normal.</param>
        ''' <param name="width">The BXF diameter.</param>
        ''' <returns>A coordinate pair for the points.</returns>
        <Obsolete("Use overload with DistanceMode instead.")>
        Public Overloads Shared Function CalculateDistancePoints(ctx As SwxContext, transform As IMathTransform, orientation As Coordinates, width As Double) As Tuple(Of Coordinates, Coordinates)
            ' Keeps the earlier behaviour, with the points centred on the root point.
            Return CalculateDistancePoints(ctx, transform, orientation, width, EdgePointType.CenterPoint)
        End Function

        ''' <summary>
        ''' Calculates the distance points of a BXF cutter.
        ''' </summary>
        ''' <param name="ctx">The SWX context.</param>
        ''' <param name="transform">The BXF transformation.</param>
        ''' <param name="orientation">The BXF direction normal.</param>
        ''' <param name="width">The BXF diameter.</param>
        ''' <returns>A coordinate pair for the points.</returns>
        Public Overloads Shared Function CalculateDistancePoints(ctx As SwxContext, transform As IMathTransform, orientation As Coordinates, width As Double, mode As EdgePointType) As Tuple(Of Coordinates, Coordinates)
            ' Points are offset along orientation and scaled by width, so orientation should have
            ' unit length. For example, root (0,0,0), orientation (1,0,0) and width 8 give (4,0,0)
            ' and (-4,0,0) in CenterPoint mode, and (0,0,0) and (8,0,0) in FirstPoint mode.
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (transform Is Nothing) Then Throw New ArgumentNullException("transform")

            Dim startPoint As IMathPoint = DirectCast(ctx.ZeroPoint.MultiplyTransform(transform), IMathPoint)
            Dim orientationVector As IMathVector = ctx.Math.CreateVector(orientation.ToArray())

            Dim point1 As IMathPoint
            Dim point2 As IMathPoint

            Select Case mode
                Case EdgePointType.CenterPoint
                    ' Half the width on each side keeps the root point in the middle.
                    Dim offsetVector As IMathVector = orientationVector.Scale(width / 2)
                    point1 = DirectCast(startPoint.AddVector(offsetVector), IMathPoint)

                    Dim reversedOffsetVector As IMathVector = offsetVector.Scale(-1)
                    point2 = DirectCast(startPoint.AddVector(reversedOffsetVector), IMathPoint)

                    Runtime.InteropServices.Marshal.ReleaseComObject(offsetVector)
                    Runtime.InteropServices.Marshal.ReleaseComObject(reversedOffsetVector)

                Case EdgePointType.FirstPoint
                    ' The first point is the root point itself, with no offset.
                    point1 = startPoint

                    Dim offsetVector As IMathVector = orientationVector.Scale(width)
                    point2 = DirectCast(startPoint.AddVector(offsetVector), IMathPoint)
                    Runtime.InteropServices.Marshal.ReleaseComObject(offsetVector)

                Case Else
                    Throw New ArgumentException("Unsupported distance mode.")
            End Select

            Runtime.InteropServices.Marshal.ReleaseComObject(orientationVector)

            ' The coordinates are copied out before the COM points are released, so the result
            ' stays valid.
            Dim result As New Tuple(Of Coordinates, Coordinates)(Coordinates.Create(point1), Coordinates.Create(point2))

            Runtime.InteropServices.Marshal.ReleaseComObject(startPoint)
            If (point1 IsNot startPoint) Then Runtime.InteropServices.Marshal.ReleaseComObject(point1)
            Runtime.InteropServices.Marshal.ReleaseComObject(point2)

            Return result
        End Function

        ''' <summary>
        ''' A NaN in the first slot is kept, because every comparison with NaN is False. NaN values
        ''' in later slots are skipped.
        ''' </summary>
        Public Shared Function Min(ParamArray values As Single()) As Single
            If (values Is Nothing) Then Throw New ArgumentNullException("values")
            If (values.Length = 0) Then Throw New ArgumentException("Values is an empty array.", "values")

            Dim result As Single = values(0)
            For i As Integer = 1 To values.Length - 1
                Dim val As Single = values(i)
                If (result > val) Then
                    result = val
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' A NaN in the first slot is kept, because every comparison with NaN is False. NaN values
        ''' in later slots are skipped.
        ''' </summary>
        Public Shared Function Max(ParamArray values As Single()) As Single
            If (values Is Nothing) Then Throw New ArgumentNullException("values")
            If (values.Length = 0) Then Throw New ArgumentException("Values is an empty array.", "values")

            Dim result As Single = values(0)
            For i As Integer = 1 To values.Length - 1
                Dim val As Single = values(i)
                If (result < val) Then
                    result = val
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Matrix values must match exactly, with no tolerance, unlike the other comparisons here.
        ''' This keeps the method consistent with GetHashCode below. Two Nothing values are equal.
        ''' </summary>
        Public Shared Function TransformEquals(transform1 As IMathTransform, transform2 As IMathTransform) As Boolean
            If (transform1 Is Nothing) Then
                If (transform2 Is Nothing) Then
                    Return True
                Else
                    Return False
                End If
            End If
            If (transform2 Is Nothing) Then Return False

            Dim tr1Coords() As Double = transform1.ArrayData
            Dim tr2Coords() As Double = transform2.ArrayData

            Return tr1Coords.SequenceEqual(tr2Coords)
        End Function

        ''' <summary>
        ''' Hashes the exact matrix values, so transforms equal under TransformEquals hash alike.
        ''' Nothing hashes to 0.
        ''' </summary>
        Public Shared Function GetHashCode(transform As IMathTransform) As Integer
            If (transform Is Nothing) Then Return 0
            Dim trCoords() As Double = transform.ArrayData
            Return ObjectUtils.GetHashCode(trCoords.Cast(Of Object))
        End Function

        ''' <summary>
        ''' Transform a 3D point from the dimension root to the sketch space.
        ''' </summary>
        ''' <param name="ctx">The SolidWorks application.</param>
        ''' <param name="sketchTransform">An absolute transformation to the sketch.</param>
        ''' <param name="coordinates">The 3D world coordinates on the sketch.</param>
        ''' <returns>The point in sketch space.</returns>
        ''' <remarks>
        ''' See: C:\Program Files\SolidWorks Corp\SolidWorks\SamplesConfignames\samples\macros\feature modules\SmartSketch.swp
        ''' </remarks>
        Public Overloads Shared Function TranslateToSketchSpace(ctx As SwxContext, sketchTransform As IMathTransform, coordinates As Coordinates) As Coordinates
            ' sketchTransform must map model space into sketch space, for example a sketch's
            ' ModelToSketchTransform.
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (sketchTransform Is Nothing) Then Throw New ArgumentNullException("sketchTransform")

            Dim parent As IMathPoint = ctx.Math.CreatePoint(coordinates.ToArray())
            Dim relative As IMathPoint = parent.MultiplyTransform(sketchTransform)

            Dim result As New Coordinates(relative.ArrayData)

            Runtime.InteropServices.Marshal.ReleaseComObject(relative)
            Runtime.InteropServices.Marshal.ReleaseComObject(parent)

            Return result
        End Function

        ''' <summary>
        ''' Transform a 2D point from the dimension root to the sketch space.
        ''' </summary>
        ''' <param name="ctx">The SolidWorks application.</param>
        ''' <param name="sketchTransform">An absolute transformation to the sketch.</param>
        ''' <param name="coordinates">The dimension coordinates on the sketch.</param>
        ''' <returns>The point in sketch space.</returns>
        ''' <remarks>
        ''' See: C:\Program Files\SolidWorks Corp\SolidWorks\SamplesConfignames\samples\macros\feature modules\SmartSketch.swp
        ''' </remarks>
        Public Overloads Shared Function TranslateToSketchSpace(ctx As SwxContext, sketchTransform As IMathTransform, coordinates As Coordinates2D) As Coordinates
            If (ctx Is Nothing) Then Throw New ArgumentNullException("ctx")
            If (sketchTransform Is Nothing) Then Throw New ArgumentNullException("sketchTransform")

            ' The 2D coordinates are placed at Z = 0 before they are transformed.
            Dim parent As IMathPoint = ctx.Math.CreatePoint(New Double() {coordinates.X, coordinates.Y, 0})
            Dim relative As IMathPoint = parent.MultiplyTransform(sketchTransform)

            Dim result As New Coordinates(relative.ArrayData)

            Runtime.InteropServices.Marshal.ReleaseComObject(relative)
            Runtime.InteropServices.Marshal.ReleaseComObject(parent)

            Return result
        End Function

    End Class

    ''' <summary>
    ''' Represents an axis rotation.
    ''' </summary>
    ''' <param name="Axis">The rotation axis.</param>
    ''' <param name="Angle">The rotation angle in radians.</param>
    <DebuggerDisplay("{Axis,nq} *{Angle,nq} rad")>
    Public Structure Rotation

        Public ReadOnly Axis As Coordinates
        Public ReadOnly Angle As Double

        ''' <summary>
        ''' Matches four numbers separated by single spaces. Each number may have a sign, fraction
        ''' and exponent. The pattern is not anchored, so surrounding text is ignored and the first
        ''' match is used.
        ''' </summary>
        Private Shared ReadOnly _rotationFormat As New Regex("((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?) ((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?) ((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?) ((?:\+|\-)?(?:0|[1-9][0-9]*)?(?:\.[0-9]*)?(?:(?:E|e)(?:\+|\-)?[0-9]+)?)", RegexOptions.Compiled Or RegexOptions.CultureInvariant Or RegexOptions.IgnoreCase)

        Public Sub New(axis As Coordinates, angle As Double)
            Me.Axis = axis
            Me.Angle = angle
        End Sub

        ''' <summary>
        ''' A match does not guarantee numbers: every group may be empty or just ".", and
        ''' Double.Parse then throws FormatException instead of ArgumentException. For example, "0 0
        ''' 1 90" gives the axis (0,0,1) and the angle 90 translated by unitTranslator.
        ''' </summary>
        Public Shared Function Parse(value As String, unitTranslator As IUnitTranslator) As Rotation
            If (value Is Nothing) Then Throw New ArgumentNullException("value")

            Dim m As Match = _rotationFormat.Match(value)
            If (m.Success) Then
                Dim x As Double = Double.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
                Dim y As Double = Double.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)
                Dim z As Double = Double.Parse(m.Groups(3).Value, CultureInfo.InvariantCulture)
                Dim angle As Double = unitTranslator.TranslateAngleToSwx(Double.Parse(m.Groups(4).Value, CultureInfo.InvariantCulture))
                Return New Rotation(New Coordinates(x, y, z), angle)
            End If

            Throw New ArgumentException(String.Format(CultureInfo.CurrentUICulture, My.Resources.InvalidVectorValue, value))
        End Function

        ''' <summary>
        ''' Rotating by the negated angle about the same axis undoes the rotation. For example, 0.5
        ''' becomes -0.5.
        ''' </summary>
        Public Function Invert() As Rotation
            Dim result As New Rotation(Me.Axis, Me.Angle * -1)
            Return result
        End Function

        ''' <summary>
        ''' Angle is already translated, so passing this text back through Parse would translate it
        ''' a second time.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "{0} {1}", Me.Axis, Me.Angle)
        End Function

    End Structure
End Namespace
