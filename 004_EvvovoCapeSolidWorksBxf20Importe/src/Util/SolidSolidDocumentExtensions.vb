Imports System.Collections.Generic
Imports System.Globalization
Imports System.Linq
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop.Geometries
Imports Evvovo.Cape.SolidWorks.Bxf20.Util
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports log4net

Namespace Util
    ''' <summary>
    ''' Contains extensions methods for <see cref="SolidSolidDocument"/>.
    ''' </summary>
    Partial Friend Module SolidSolidDocumentExtensions

        Private ReadOnly _log As ILog = CapeLog.GetLogger(GetType(SolidSolidDocumentExtensions))

        <Extension()>
        Public Sub CreateSketch(ByVal document As SolidSolidDocument)
            ' Create a new sketch as we need to use the previous face in importing the
            ' machining
            Dim sketchManager As ISketchManager = document.Model.SketchManager
            ' The sketch starts on whatever is currently selected. The handle is released here,
            ' and later steps reach the sketch through ActiveSketch.
            sketchManager.InsertSketch(True)
            Dim sketch As ISketch = sketchManager.ActiveSketch
            Marshal.ReleaseComObject(sketchManager)
            If sketch Is Nothing Then
                Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.InsertSketchIntoFailed, document.Title))
            End If
            Marshal.ReleaseComObject(sketch)
        End Sub

        ''' <summary>
        ''' Used in error messages. Returns Nothing when no sketch is open.
        ''' </summary>
        Private Function GetActiveSketchName(ByVal document As SolidSolidDocument) As String
            Dim mgr As ISketchManager = document.Model.SketchManager
            Dim activeSketch As ISketch = mgr.ActiveSketch
            Dim result As String
            If activeSketch Is Nothing Then
                result = Nothing
            Else
                ' A sketch is also a feature, so its tree name is read through IFeature.
                result = DirectCast(activeSketch, IFeature).Name
                Marshal.ReleaseComObject(activeSketch)
            End If
            Marshal.ReleaseComObject(mgr)
            Return result
        End Function

        ''' <summary>
        ''' Finds the plane in the Feature Manager with the specified metadata.
        ''' </summary>
        ''' <param name="ctx">The context.</param>
        ''' <param name="orientation">The orientation to match.</param>
        ''' <param name="location">The location to match.</param>
        ''' <param name="flipPlane">On exit, indicates whether the returned plane needs to be flipped.</param>
        ''' <exception cref="SolidWorksException">If the plane could not be created.</exception>
        <Extension()>
        Public Function GetOrCreatePlane(ByVal document As SolidSolidDocument, ByVal ctx As SwxContext, ByVal orientation As IMathVector, ByVal location As Coordinates, <Out> ByRef flipPlane As Boolean) As IFeature
            ' One point object serves every plane test and the plane creation. It is released on
            ' both the match and the creation paths.
            Dim pointObject As MathPoint = ctx.Math.CreatePoint(location.ToArray)

            Using enumerator As New FilteredFeatureEnumerator(document, "RefPlane")
                While enumerator.MoveNext
                    ' Get the plane associated with the feature
                    Dim refPlane As IRefPlane = DirectCast(enumerator.Current.GetSpecificFeature2, IRefPlane)

                    Try
                        ' Get the normal of the plane
                        Dim planeNormal As IMathVector = BxfMathUtils.GetPlaneNormal(ctx, refPlane)

                        ' Does the orientation match
                        Try
                            ' OrientationEquals sets flipPlane. A plane with the opposite normal
                            ' matches with flipPlane True.
                            If BxfMathUtils.OrientationEquals(orientation, planeNormal, flipPlane) Then
                                ' Does this plane pass through the point
                                If BxfMathUtils.IsPointOnPlane(ctx, refPlane, pointObject) Then
                                    enumerator.SpareCurrent()
                                    ' The matched feature goes to the caller unreleased.
                                    ' CreateSketchFor releases it after selecting it.
                                    Marshal.ReleaseComObject(pointObject)
                                    Return enumerator.Current
                                End If
                            End If
                        Finally
                            ' The normal is released for every plane, including the one returned.
                            Marshal.ReleaseComObject(planeNormal)
                        End Try

                    Finally
                        ' The RefPlane is released for every plane, including the one returned.
                        Marshal.ReleaseComObject(refPlane)
                    End Try
                End While
            End Using

            ' No match, create a new plane
            flipPlane = False
            Dim createdPlane As IFeature = CreatePlane(document, orientation, pointObject)
            Marshal.ReleaseComObject(pointObject)
            Return createdPlane
        End Function

        ''' <summary>
        ''' Extrudes the active sketch.
        ''' </summary>
        ''' <param name="document">The target part.</param>
        ''' <param name="depth">The depth of the extrusion</param>
        ''' <param name="flipped">Whether to reverse the direction of the extrude.</param>
        ''' <returns>The extrude feature.</returns>
        ''' <exception cref="SolidWorksException">If the sketch has a length of zero.</exception>
        <Extension()>
        Public Function ExtrudeActiveSketch(ByVal document As SolidSolidDocument, ByVal depth As Double, ByVal flipped As Boolean) As IFeature
            Dim featureMgr As IFeatureManager = document.Model.FeatureManager
            ' A negative depth becomes a positive depth in the opposite direction. For example,
            ' -0.02 with flipped False becomes 0.02 with flipped True.
            If depth < 0 Then
                depth = -depth
                flipped = Not flipped
            End If


            Try
                ' Call the extrusion
                Dim extrusion As IFeature = featureMgr.FeatureExtrusion3(True, False, flipped, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, _
                                                                         depth, 0, False, False, False, False, 0, 0, False, False, False, False, _
                                                                         True, False, True, 0, 0, False)
                If extrusion Is Nothing Then
                    Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.FailedToCreateExtrusionFeature, document, GetActiveSketchName(document)))
                End If
                Return extrusion
            Finally
                ' The feature manager is released on both success and failure.
                Marshal.ReleaseComObject(featureMgr)
            End Try
        End Function


        ''' <summary>
        ''' Create an extruded cut for the active cut sketch.
        ''' </summary>
        ''' <param name="document">The target part.</param>
        ''' <param name="depth">The depth of the cut.</param>
        ''' <param name="flipped">Whether to reverse the direction of the cut</param>
        ''' <returns>The cut feature.</returns>
        ''' <remarks>The sketch must be open in the part.</remarks>
        <Extension()>
        Public Function CutActiveSketch(ByVal document As SolidSolidDocument, ByVal depth As Double, ByVal flipped As Boolean) As IFeature
            Dim featureMgr As IFeatureManager = document.Model.FeatureManager

            Try
                ' Invoke Cut Extrude
                Dim cut As IFeature = featureMgr.FeatureCut3(True, False, flipped, swEndConditions_e.swEndCondBlind, swEndConditions_e.swEndCondBlind, depth, 0, False, False, False, _
                                                                         False, 0, 0, False, False, False, False, False, False, True, False, True, True, 0, 0, _
                                                                         False)

                If cut Is Nothing Then
                    ' The sketch name is read before closing, because afterwards there is no
                    ' active sketch to name.
                    Dim sketchName As String = GetActiveSketchName(document)
                    ' On failure the sketch is closed so the document is not left in sketch mode
                    ' for the next operation.
                    CloseActiveSketch(document)
                    Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.FailedToCreateCutFeature, document, sketchName))
                End If
                Return cut
            Finally
                Marshal.ReleaseComObject(featureMgr)
            End Try
        End Function

        ''' <summary>
        ''' Closes the active sketch, if there is one.
        ''' </summary>
        <Extension()>
        Public Sub CloseActiveSketch(ByVal document As SolidSolidDocument)
            ' Now close the sketch.
            Dim mgr As ISketchManager = document.Model.SketchManager
            Dim activeSketch As ISketch = mgr.ActiveSketch
            If activeSketch IsNot Nothing Then
                Marshal.ReleaseComObject(activeSketch)
                ' InsertSketch(False) leaves sketch mode. It runs only when a sketch is open, so
                ' calling this with none open does nothing.
                mgr.InsertSketch(False)
            End If
            Marshal.ReleaseComObject(mgr)
        End Sub


        <Extension()>
        Public Sub CutBySurface(ByVal document As SolidSolidDocument, ByVal plane As IFeature, ByVal flipped As Boolean)
            If plane Is Nothing Then Throw New ArgumentNullException("plane")

            ' Select a surface of the plane
            If Not plane.Select2(False, -1) Then
                Throw New SolidWorksException(My.Resources.SelectPlaneForCutFailed)
            End If

            ' Perform a CutSurface with above selection
            Dim featureManager As IFeatureManager = document.Model.FeatureManager
            Dim errors As Integer
            Dim cutSurfaceFeat As IFeature = featureManager.InsertCutSurface(flipped, -1, False, True, Nothing, errors)
            Marshal.ReleaseComObject(featureManager)
            ' Either a missing feature or a nonzero error code counts as failure. The code is
            ' reported by its swSurfaceCutFeatureError_e name.
            If cutSurfaceFeat Is Nothing OrElse errors <> 0 Then
                Throw New SolidWorksException(String.Format(CultureInfo.CurrentUICulture, My.Resources.FailedToCreateCutSurfaceFeature, CType(errors, swSurfaceCutFeatureError_e).ToString))
            End If
            Marshal.ReleaseComObject(cutSurfaceFeat)
        End Sub

        ''' <summary>
        ''' Selects the edges, returning a value indicating whether any edges were selected.
        ''' </summary>
        ''' <param name="edges">The edges.</param>
        Private Function SelectEdges(ByVal document As SolidSolidDocument, ByVal edges As IEnumerable(Of IEdge), ByVal releaseEdges As Boolean) As Boolean
            If edges Is Nothing Then Throw New ArgumentNullException("edges")

            ' Stays False for an empty sequence, which callers turn into a "no edge found" error.
            Dim edgeSelected As Boolean = False

            For Each edge As IEdge In edges
                If Not DirectCast(edge, IEntity).Select4(edgeSelected, Nothing) Then
                    Throw New SolidWorksException("Failed to select edge for fillet.")
                End If
                edgeSelected = True
                ' Edges are released here only when releaseEdges is set; otherwise the caller
                ' keeps ownership. A lazy FindEdges sequence is enumerated and searched at this
                ' point.
                If releaseEdges Then
                    Marshal.ReleaseComObject(edge)
                End If
            Next edge

            Return edgeSelected
        End Function

        ''' <summary>
        ''' Creates a fillet for the specified edges in the model.
        ''' </summary>
        ''' <param name="edges">The edges to fillet.</param>
        ''' <param name="radius">The radius of the fillet.</param>
        ''' <remarks>
        ''' If one or more edges can't be selected or an error occurs, an error will be raised.
        ''' </remarks>
        <Extension()>
        Public Sub CreateFillet(ByVal document As SolidSolidDocument, ByVal edges As IEnumerable(Of IEdge), ByVal radius As Double, Optional ByVal releaseEdges As Boolean = False)

            If Not SelectEdges(document, edges, releaseEdges) Then
                Throw New SolidWorksException(String.Format(My.Resources.FailedToFindEdgeForFillet))
            End If

            Dim featureManager As IFeatureManager = document.Model.FeatureManager
            ' The fillet applies radius to the edges currently selected.
            Dim filletFeature As IFeature = CType(featureManager.FeatureFillet(66, radius, 0, 0, Nothing, Nothing, Nothing), Feature)
            Marshal.ReleaseComObject(featureManager)
            If filletFeature Is Nothing Then
                Throw New SolidWorksException(My.Resources.FailedToCreateFilletFeature)
            End If
            Marshal.ReleaseComObject(filletFeature)
        End Sub

        ''' <summary>
        ''' Creates a chamfer for the specified edges in the model.
        ''' </summary>
        ''' <param name="edges">The edges to chamfer.</param>
        ''' <param name="distance">The size of the chamfer.</param>
        ''' <remarks>
        ''' If one or more edges can't be selected or an error occurs, an error will be raised.
        ''' </remarks>
        <Extension()>
        Public Sub CreateChamfer(ByVal document As SolidSolidDocument, ByVal edges As IEnumerable(Of Edge), ByVal distance As Double, Optional ByVal releaseEdges As Boolean = False)
            ' An equal-distance chamfer is made by passing the same distance twice.
            CreateChamfer(document, edges, distance, distance, releaseEdges)
        End Sub

        ''' <summary>
        ''' Creates a chamfer for the specified edges in the model.
        ''' </summary>
        ''' <param name="edges">The edges to chamfer.</param>
        ''' <param name="distance1">The size of the chamfer.</param>
        ''' <param name="distance2">The size of the second chamfer distance.</param>
        ''' <remarks>
        ''' If one or more edges can't be selected or an error occurs, an error will be raised.
        ''' </remarks>
        Public Sub CreateChamfer(ByVal document As SolidSolidDocument, ByVal edges As IEnumerable(Of Edge), ByVal distance1 As Double, ByVal distance2 As Double, Optional ByVal releaseEdges As Boolean = False)

            If Not SelectEdges(document, edges, releaseEdges) Then
                Throw New SolidWorksException(String.Format(My.Resources.FailedToFindEdgeForChamfer))
            End If

            Dim featureManager As IFeatureManager = document.Model.FeatureManager
            ' The chamfer applies distance1 and distance2 to the edges currently selected.
            Dim chamferFeature As IFeature = featureManager.InsertFeatureChamfer(11, 18, distance1, 0, distance2, 0, 0, 0)
            Marshal.ReleaseComObject(featureManager)
            If chamferFeature Is Nothing Then
                Throw New SolidWorksException(My.Resources.FailedToCreateChamferFeature)
            End If
            Marshal.ReleaseComObject(chamferFeature)
        End Sub

        ''' <summary>
        ''' Draws a corner rectangle using the sketch manager.
        ''' </summary>
        <Extension()>
        Public Sub DrawCornerRectangle(ByVal part As SolidSolidDocument, ByVal pointA As IMathPoint, ByVal pointB As IMathPoint)
            Dim sketchManager As SketchManager = part.Model.SketchManager
            Dim sketch As Sketch = CType(sketchManager, ISketchManager).ActiveSketch
            ' A sketch must be open. The model-space points are moved into sketch space, because
            ' CreateLine takes sketch coordinates.
            Dim transform As IMathTransform = CType(sketch, ISketch).ModelToSketchTransform
            Marshal.ReleaseComObject(sketch)

            Dim transformedPointA As IMathPoint = pointA.MultiplyTransform(transform)
            Dim transformedPointB As IMathPoint = pointB.MultiplyTransform(transform)
            Marshal.ReleaseComObject(transform)
            Dim pointAData As Double() = transformedPointA.ArrayData
            Dim pointBData As Double() = transformedPointB.ArrayData
            Marshal.ReleaseComObject(transformedPointA)
            Marshal.ReleaseComObject(transformedPointB)

            CreateCornerRectangle(sketchManager, pointAData(0), pointAData(1), pointAData(2), pointBData(0), pointBData(1), pointBData(2))

            Marshal.ReleaseComObject(sketchManager)
        End Sub

        ''' <summary>
        ''' Delegates to sketch manager to insert the corner rectangle.
        ''' </summary>
        ''' <param name="sketchManager">The sketch manager</param>
        ''' <param name="x1">The x-coordinate of the first point</param>
        ''' <param name="y1">The y-coordinate of the first point</param>
        ''' <param name="z1">The z-coordinate of the first point</param>
        ''' <param name="x2">The x-coordinate of the second point</param>
        ''' <param name="y2">The y-coordinate of the second point</param>
        ''' <param name="z2">The z-coordinate of the second point</param>
        Private Sub CreateCornerRectangle(ByVal sketchManager As SketchManager, ByVal x1#, ByVal y1#, ByVal z1#, _
                                          ByVal x2#, ByVal y2#, ByVal z2#)
            ' The four lines form a closed loop in order. z is forced to 0 because the transformed
            ' points lie in the sketch plane, so z1 and z2 go unused. Corners (0,0) and (0.1,0.05)
            ' give (0,0), (0.1,0), (0.1,0.05), (0,0.05).
            DrawLineOrThrow(sketchManager, x1, y1, 0, x2, y1, 0)
            DrawLineOrThrow(sketchManager, x2, y1, 0, x2, y2, 0)
            DrawLineOrThrow(sketchManager, x2, y2, 0, x1, y2, 0)
            DrawLineOrThrow(sketchManager, x1, y2, 0, x1, y1, 0)
        End Sub

        ''' <summary>
        ''' Draws a line using the sketch manager.
        ''' </summary>
        Private Sub DrawLineOrThrow(ByVal sketchManager As SketchManager, ByVal x1#, ByVal y1#, ByVal z1#, ByVal x2#, ByVal y2#, ByVal z2#)
            Dim segment As SketchSegment = sketchManager.CreateLine(x1, y1, z1, x2, y2, z2)
            ' A Nothing segment stops the rectangle part-way, and lines already drawn stay in the
            ' sketch.
            If segment IsNot Nothing Then
                Marshal.ReleaseComObject(segment)
            Else
                Throw New SolidWorksException(My.Resources.FailedToCreateRectangleByLine)
            End If
        End Sub

        Public Sub InsertBxfCoordinateSystem(ByVal document As SolidSolidDocument)
            Dim featureManager As FeatureManager = document.Model.FeatureManager
            Dim leftFace As Feature = document.GetPlane(StandardPlane.Right)
            Dim bottomFace As Feature = document.GetPlane(StandardPlane.Top)
            CType(leftFace, IFeature).Select2(False, 4)
            ' Append is True, so both standard planes are selected together when the coordinate
            ' system is inserted.
            CType(bottomFace, IFeature).Select2(True, 8)
            Dim coordSystem As Feature = CType(featureManager, IFeatureManager).InsertCoordinateSystem(False, False, False)
            ' A fixed name lets the coordinate system be found by name in the feature tree.
            CType(coordSystem, IFeature).Name = "BXFCoordSys"

            Marshal.ReleaseComObject(coordSystem)
            Marshal.ReleaseComObject(leftFace)
            Marshal.ReleaseComObject(bottomFace)
            Marshal.ReleaseComObject(featureManager)
        End Sub

    End Module
End Namespace
