' Builds up a single SolidWorks math transform by multiplying translations, rotations and scalings
' into it one call at a time. The Negate variants multiply in the inverse of the same step. The
' accumulated result is exposed through Transform. Each intermediate transform is released after
' use, and _destroyTransform tracks whether the current accumulated transform is owned here and
' may be released when it is replaced.
Imports System
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Util
Imports SW = SolidWorks.Interop.sldworks

Namespace Util

    Friend Class Transformer
        Private ReadOnly _ctx As SwxContext
        Private _totalTransform As SW.IMathTransform
        Private _destroyTransform As Boolean

        Public ReadOnly Property Transform() As SW.IMathTransform
            Get
                Return _totalTransform
            End Get
        End Property

        Public Sub New(ByVal ctx As SwxContext)
            ' Starts from a standard transform created here, so it is owned and gets released on
            ' the first multiplication.
            Me.New(ctx, SolidMath.CreateStandardTransform(ctx.Math), True)
        End Sub

        Public Sub New(ByVal ctx As SwxContext, ByVal initialTransform As SW.MathTransform, ByVal destroyTransform As Boolean)
            If ctx Is Nothing Then Throw New System.ArgumentNullException("ctx")
            _ctx = ctx
            _totalTransform = initialTransform
            ' Passing False keeps a caller-supplied initial transform alive, because this class
            ' never releases it.
            _destroyTransform = destroyTransform
        End Sub

        Public Sub Translate(ByVal coords As Coordinates)
            Dim offsetTransform = SolidMath.CreateTranslateTransform(_ctx.Math, coords.X, coords.Y, coords.Z)
            Multiply(offsetTransform)
            Marshal.FinalReleaseComObject(offsetTransform)
        End Sub

        Public Sub NegateTranslate(ByVal coords As Coordinates)
            Dim offsetTransform = SolidMath.CreateTranslateTransform(_ctx.Math, coords.X, coords.Y, coords.Z)
            Dim inverseOffsetTransform = offsetTransform.Inverse()
            Multiply(inverseOffsetTransform)
            Marshal.FinalReleaseComObject(inverseOffsetTransform)
            Marshal.FinalReleaseComObject(offsetTransform)
        End Sub

        Public Sub Rotate(ByVal rotate As Rotation)
            ' The rotation is about the given axis through the context's zero point, by the
            ' rotation's angle.
            Dim rotationTransform = BxfMathUtils.CreateRotateAxis(_ctx.Math, _ctx.ZeroPoint, rotate.Axis, rotate.Angle)
            Multiply(rotationTransform)
            Marshal.ReleaseComObject(rotationTransform)
        End Sub

        Public Sub NegateRotate(ByVal rotate As Rotation)
            Dim rotationTransform = BxfMathUtils.CreateRotateAxis(_ctx.Math, _ctx.ZeroPoint, rotate.Axis, rotate.Angle)
            Dim invRotationTransform = rotationTransform.Inverse()
            Multiply(invRotationTransform)
            Marshal.ReleaseComObject(invRotationTransform)
            Marshal.ReleaseComObject(rotationTransform)
        End Sub

        Public Sub Scale(ByVal scale As Double)
            Dim scaleTransform = SolidMath.CreateScaleTransform(_ctx.Math, scale)
            Multiply(scaleTransform)
            Marshal.FinalReleaseComObject(scaleTransform)
        End Sub

        Private Sub Multiply(ByVal transform As SW.IMathTransform)
            If transform Is Nothing Then Throw New ArgumentNullException("transform")
            ' The step transform's Multiply is called with the accumulated transform as its
            ' argument, and the product replaces the accumulated transform.
            Dim newMatrix = DirectCast(transform.Multiply(_totalTransform), SW.IMathTransform)
            If _destroyTransform Then
                Marshal.FinalReleaseComObject(_totalTransform)
            End If
            _totalTransform = newMatrix
            ' The product was created here, so from now on the accumulated transform is always
            ' owned and is released on the next step.
            _destroyTransform = True
        End Sub

    End Class

End Namespace
