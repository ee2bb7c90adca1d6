Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util
    Partial Friend Module SolidSolidDocumentExtensions

        ''' <summary>
        ''' Creates a reference plane through <paramref name="origin"/> with the normal
        ''' <paramref name="orientation"/>: a 3D sketch holds the point and a line along the normal,
        ''' and the plane is made coincident with the point and perpendicular to the line.
        ''' </summary>
        Private Function CreatePlane(document As SolidSolidDocument, orientation As IMathVector, origin As IMathPoint) As IFeature
            Dim model As ModelDoc2 = document.Model
            ' ArrayData holds x, y and z at indexes 0 to 2, both for the point and for the vector.
            Dim p As Double() = DirectCast(origin.ArrayData, Double())
            Dim n As Double() = DirectCast(orientation.ArrayData, Double())
            Dim sketchManager As SketchManager = model.SketchManager
            Dim point As SketchPoint
            Dim line As SketchSegment
            Try
                model.ClearSelection2(True)
                ' The first Insert3DSketch opens a 3D sketch, and the second, after the entities,
                ' closes it again.
                sketchManager.Insert3DSketch(True)
                point = sketchManager.CreatePoint(p(0), p(1), p(2))
                ' The line runs from the origin to origin plus normal, so its direction is the
                ' normal, e.g. origin (1, 0, 0) and normal (0, 0, 1) give an end at (1, 0, 1).
                line = sketchManager.CreateLine(p(0), p(1), p(2), p(0) + n(0), p(1) + n(1), p(2) + n(2))
                sketchManager.Insert3DSketch(True)
            Finally
                Marshal.ReleaseComObject(sketchManager)
            End Try
            ' A sketch call that fails returns Nothing.
            If point Is Nothing OrElse line Is Nothing Then
                Throw New SolidWorksException(My.Resources.FailedToSelectStandardPlane)
            End If

            Dim selectionManager As SelectionMgr = DirectCast(model.SelectionManager, SelectionMgr)
            Dim selectData As SelectData = DirectCast(selectionManager.CreateSelectData(), SelectData)
            ' Mark 0 makes the point the first reference and mark 1 makes the line the second;
            ' Select4 with False starts a new selection, and with True appends to it.
            selectData.Mark = 0
            point.Select4(False, selectData)
            selectData.Mark = 1
            line.Select4(True, selectData)
            Marshal.ReleaseComObject(point)
            Marshal.ReleaseComObject(line)

            Dim featureManager As FeatureManager = model.FeatureManager
            Try
                ' The first reference (the point) gets the coincident constraint and the second
                ' (the line) gets the perpendicular one; the third reference is unused.
                Dim plane As IFeature = DirectCast(featureManager.InsertRefPlane(CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Coincident), 0,
                                                                                  CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Perpendicular), 0, 0, 0), IFeature)
                If plane Is Nothing Then Throw New SolidWorksException(My.Resources.FailedToSelectStandardPlane)
                Return plane
            Finally
                ' Cleared in Finally so that the point and line stay selected for no later
                ' operation, even when the insert fails.
                model.ClearSelection2(True)
                Marshal.ReleaseComObject(featureManager)
            End Try
        End Function
    End Module
End Namespace
