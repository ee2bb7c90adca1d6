' Builds rectangular grooves in a SolidWorks part. CalculateBasePoints turns BXF orientations and
' sizes into two opposite rectangle corners in SolidWorks units, and CreateGroove sketches that
' rectangle on a plane chosen by the cut orientation, then cuts it to a depth. The two returned
' points are not released here, so the caller owns them.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Namespace Util.Machinigs
    Friend NotInheritable Class GrooveUtils

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The rectangle spans w along the width direction and r on each side of the transformed
        ''' zero point along the sketch normal. For w = 10 and r = 2, one corner sits at normal
        ''' offset -2 and width 0, and the other at normal offset +2 and width 10, before unit
        ''' translation.
        ''' </summary>
        Public Shared Function CalculateBasePoints(ctx As ImportContext, transform As IMathTransform, widthOrientation As Coordinates, cutOrientation As Coordinates, w As Double, r As Double) As Tuple(Of IMathPoint, IMathPoint)
            Dim width As IMathVector = ctx.UnitTranslator.TranslateToSwxVector(ctx.BxfContext, widthOrientation, True)
            Dim widthNorm As IMathVector = width.Normalise()
            Dim widthVec = CType(widthNorm.Scale(ctx.UnitTranslator.TranslateToSwx(w)), IMathVector)
            Dim cut As IMathVector = ctx.UnitTranslator.TranslateToSwxVector(ctx.BxfContext, cutOrientation, True)
            ' The cross product is taken from the unnormalised vectors, so it is normalised before
            ' it is scaled by r.
            Dim sketchNormalVec = CType(width.Cross(cut), IMathVector)
            Dim sketchNormal As IMathVector = sketchNormalVec.Normalise()
            Dim depthRawVec = CType(sketchNormal.Scale(ctx.UnitTranslator.TranslateToSwx(r)), IMathVector)
            Dim depthVec = CType(depthRawVec.Scale(-1.0), IMathVector)
            Dim zero = CType(CType(ctx.BxfContext.ZeroPoint, IMathPoint).MultiplyTransform(transform), IMathPoint)
            Dim deepCorner = CType(zero.AddVector(depthVec), IMathPoint)
            Dim widthCorner = CType(zero.AddVector(widthVec), IMathPoint)
            Dim widthDepthCorner = CType(widthCorner.AddVector(depthRawVec), IMathPoint)
            Marshal.ReleaseComObject(widthCorner)
            Marshal.ReleaseComObject(depthRawVec)
            Marshal.ReleaseComObject(depthVec)
            Marshal.ReleaseComObject(widthVec)
            Marshal.ReleaseComObject(widthNorm)
            Marshal.ReleaseComObject(sketchNormal)
            Marshal.ReleaseComObject(sketchNormalVec)
            Marshal.ReleaseComObject(cut)
            Marshal.ReleaseComObject(width)
            Marshal.ReleaseComObject(zero)
            Return New Tuple(Of IMathPoint, IMathPoint)(deepCorner, widthDepthCorner)
        End Function

        Public Shared Sub CreateGroove(ctx As ImportContext, part As SolidPart, transform As IMathTransform, points As Tuple(Of IMathPoint, IMathPoint), cutOrientation As Coordinates, d As Double)
            Dim isFlipped As Boolean
            Dim startSketch = part.CreateSketch(ctx, cutOrientation, transform, isFlipped)
            Marshal.ReleaseComObject(startSketch)
            ' Sketch updates stay off while drawing and cutting, and the Finally block turns them
            ' back on even if either step throws.
            part.ToggleSketchUpdate(False)
            Try
                part.DrawCornerRectangle(points.Item1, points.Item2)
                ' The direction flag is the negation of the flip that CreateSketch reported.
                Dim groove2 = part.CutActiveSketch(ctx.UnitTranslator.TranslateToSwx(d), Not isFlipped)
                Marshal.ReleaseComObject(groove2)
            Finally
                part.ToggleSketchUpdate(True)
            End Try
        End Sub

    End Class
End Namespace
