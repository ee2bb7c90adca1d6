' Opens sketches on a part at a given location and orientation, finds solid-body edges between two
' points, and computes an axis-aligned bounding box from face tessellation. The CreateSketch
' overloads turn a BXF orientation into a SolidWorks vector through the import context's unit
' translator, transform it and normalise it, then hand it to CreateSketchFor. CreateSketchFor
' first asks FindFace for a face with a matching normal that contains the location, and otherwise
' falls back to a reference plane from SolidSolidDocumentExtensions.GetOrCreatePlane. COM objects
' are released with Marshal.ReleaseComObject once no longer needed, while the returned sketch,
' face and yielded edges are left for the caller to release.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop.Machinings
Imports Evvovo.Cape.SolidWorks.Bxf20.Interop.Geometries
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace Util
    Friend Module SolidPartExtensions

        ''' <summary>
        ''' Creates a new sketch for the specified part.
        ''' </summary>
        ''' <param name="ctx">The context.</param>
        ''' <param name="location">The location at which to create sketch.</param>
        ''' <param name="orientation">The orientation to use when creating the sketch.</param>
        ''' <param name="outFlippedOrientation">On exit, indicates whether the orientation is flipped.</param>
        ''' <returns>The SolidWorks object.</returns>
        <Extension()>
        Public Function CreateSketchFor(ByVal part As SolidPart, ByVal ctx As SwxContext, ByVal location As Coordinates, ByVal orientation As IMathVector, <Out> ByRef outFlippedOrientation As Boolean) As ISketch
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            If part Is Nothing Then Throw New ArgumentNullException("part")
            If orientation Is Nothing Then Throw New ArgumentNullException("orientation")

            Dim sketchManager As ISketchManager = part.Model.SketchManager
            Try
            ' The method refuses to run while a sketch is already open. The probed sketch is
            ' released before throwing so the reference is not kept alive.
            Dim activeSketch As Sketch = sketchManager.ActiveSketch
            If activeSketch IsNot Nothing Then
                Marshal.ReleaseComObject(activeSketch)
                Throw New SolidWorksException("A sketch has already been opened.")
            End If

            ' Retrieve face using location and orientation - if face is not null, select it
            ' and create sketch; else we create the plane used for sketch orientation.
            Dim face As IFace2 = FindFace(part, location, orientation, outFlippedOrientation)
            ' A matching face takes priority over a plane, and in that case FindFace has already
            ' set outFlippedOrientation. Select4(False, ...) replaces any current selection, so
            ' InsertSketch attaches only to this face.
            If face IsNot Nothing Then
                If Not DirectCast(face, IEntity).Select4(False, Nothing) Then Throw New SolidWorksException("Failed to select face.")
                Marshal.ReleaseComObject(face)
            Else
                ' With no matching face, GetOrCreatePlane reuses a RefPlane feature whose normal
                ' matches and which passes through the location, or creates one. It also
                ' overwrites outFlippedOrientation.
                Dim plane As IFeature = SolidSolidDocumentExtensions.GetOrCreatePlane(part, ctx, orientation, location, outFlippedOrientation)
                If Not plane.Select2(False, -1) Then Throw New SolidWorksException("Failed to select plane feature.")
                Marshal.ReleaseComObject(plane)
            End If

            ' With the face or plane selected, InsertSketch(True) opens a new sketch on it.
            ' Re-reading ActiveSketch is the only success check, and the sketch returned is not
            ' released here because the caller owns it.
            sketchManager.InsertSketch(True)
            activeSketch = sketchManager.ActiveSketch
            If activeSketch Is Nothing Then Throw New SolidWorksException("Failed to create new sketch.")
            Return activeSketch
            Finally
                ' The sketch manager is released on every path, including the throws above.
                Marshal.ReleaseComObject(sketchManager)
            End Try
        End Function

        ''' <summary>
        ''' Finds the face of the specified part which has the specified location and orientation.
        ''' </summary>
        Public Function FindFace(ByVal part As SolidPart, ByVal location As Coordinates, ByVal orientation As IMathVector, <Out> ByRef outReverseOrientation As Boolean) As IFace2
            Dim bodies As Object() = part.Part.GetBodies2(CInt(swBodyType_e.swSolidBody), False)

            ' The orientation's components are compared as a point against each face normal, so
            ' the vector should be normalised, as the CreateSketch overload does.
            Dim arrayData As Double() = orientation.ArrayData

            ' Copy orientation and reverse 
            Dim negatedVector As MathVector = orientation.Scale(-1)
            ' The negated copy lets a face whose normal points the opposite way also match, and
            ' outReverseOrientation records which case hit. For example, orientation (0,0,1)
            ' against a normal of (0,0,-1) matches here and sets it to True.
            Dim negArraydata As Double() = negatedVector.ArrayData

            Try
                If bodies IsNot Nothing Then
                    For Each body As IBody2 In bodies
                        Try
                            Dim face As IFace2 = body.GetFirstFace
                            While face IsNot Nothing
                                Dim orientationMatches As Boolean = False
                                Dim normal As Double() = face.Normal
                                If BxfMathUtils.PointEquals(arrayData, normal) Then
                                    outReverseOrientation = False
                                    orientationMatches = True
                                ElseIf BxfMathUtils.PointEquals(negArraydata, normal) Then
                                    outReverseOrientation = True
                                    orientationMatches = True
                                End If

                                If orientationMatches Then
                                    ' Check the location is correct.
                                    Dim closestPoint As Double() = face.GetClosestPointOn(location.X, location.Y, location.Z)
                                    If BxfMathUtils.PointEquals(location.X, location.Y, location.Z, closestPoint(0), closestPoint(1), closestPoint(2)) Then
                                        ' The face is returned unreleased and becomes the caller's
                                        ' to release.
                                        Return face
                                    End If
                                End If

                                ' Next face
                                Dim oldFace As IFace2 = face
                                ' The next face is fetched before the current one is released,
                                ' because GetNextFace needs the live object.
                                face = oldFace.GetNextFace
                                Marshal.ReleaseComObject(oldFace)
                            End While
                        Finally
                            Marshal.ReleaseComObject(body)
                        End Try
                    Next
                End If
                Return Nothing

            Finally
                ' Only the locally created negated vector is released here; the caller's
                ' orientation is untouched.
                Marshal.ReleaseComObject(negatedVector)
            End Try
        End Function

        ''' <summary>
        ''' Finds the edge at the specified location in the specified part. The direction of the edge can be absolute or mathematical.
        ''' </summary>
        ''' <param name="ctx">The context.</param>
        ''' <param name="edge">The BXF edge to find.</param>
        ''' <returns>The <see cref="Edge"/>s that match.</returns>
        Public Function FindEdges(ByVal part As SolidPart, ByVal ctx As ImportContext, ByVal edge As BxfTargetEdge) As IEnumerable(Of Edge)
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            If part Is Nothing Then Throw New ArgumentNullException("part")

            ' Get the mapped start and end points
            Dim mappedStartPoint As Coordinates = ctx.UnitTranslator.TranslateToSwx(edge.StartPoint)
            Dim mappedEndPoint As Coordinates = ctx.UnitTranslator.TranslateToSwx(edge.EndPoint)

            Return FindEdges(part, ctx.BxfContext, mappedStartPoint, mappedEndPoint)
        End Function

        <Extension()>
        Public Function CreateSketch(ByVal part As SolidPart, ByVal ctx As ImportContext, ByVal orientation As Coordinates, ByVal transform As IMathTransform, <Out> ByRef outFlippedOrientation As Boolean) As ISketch
            ' The sketch origin is taken from the transform via GetRootPoint, and the rest of the
            ' work is delegated to the overload that takes an explicit point.
            Dim insertPoint As Coordinates = BxfMathUtils.GetRootPoint(ctx.BxfContext, transform)
            Return CreateSketch(part, ctx, insertPoint, orientation, transform, outFlippedOrientation)
        End Function

        ''' <summary>
        ''' Creates a sketch based upon the XYZ orientation which is transformed by the specified transformation.
        ''' </summary>
        Public Function CreateSketch(ByVal part As SolidPart, ByVal ctx As ImportContext, ByVal insertPoint As Coordinates, ByVal orientation As Coordinates, ByVal transform As IMathTransform, <Out> ByRef outFlippedOrientation As Boolean) As ISketch

            ' The BXF orientation is converted to a SolidWorks vector, moved into the target frame
            ' by the transform, then normalised so that its length cannot affect the normal
            ' comparisons in FindFace and GetOrCreatePlane. The intermediate vectors are released
            ' straight away.
            Dim swxVector As IMathVector = ctx.UnitTranslator.TranslateToSwxVector(ctx.BxfContext, orientation, False)
            Dim transformedVector As IMathVector = swxVector.MultiplyTransform(transform)
            Dim normTransformedVector As IMathVector = transformedVector.Normalise()
            Marshal.ReleaseComObject(swxVector)
            Marshal.ReleaseComObject(transformedVector)

            ' The sketch is still open on return, and the normalised vector is released only after
            ' CreateSketchFor has finished with it.
            Dim sketch As ISketch = CreateSketchFor(part, ctx.BxfContext, insertPoint, normTransformedVector, outFlippedOrientation)
            Marshal.ReleaseComObject(normTransformedVector)
            Return sketch
        End Function

        ''' <summary>
        ''' Calculates the bounding box of the specified part.
        ''' </summary>
        Public Function CalculateBoundingBox(ByVal part As SolidPart) As BoundingBox
            ' The nullable lets the first body's box seed the result instead of merging with an
            ' empty box. swAllBodies is used here, unlike the face and edge searches, and a part
            ' with no bodies yields BoundingBox.Zero.
            Dim result As BoundingBox?
            Dim bodies As Object() = part.Part.GetBodies2(CInt(swBodyType_e.swAllBodies), False)
            If bodies IsNot Nothing Then
                For Each rawBody As Body2 In bodies
                    Dim currentBoundingBox As BoundingBox = CalculateBoundingBox(rawBody)

                    If result.HasValue Then
                        result = result.Value.Merge(currentBoundingBox)
                    Else
                        result = currentBoundingBox
                    End If
                    Marshal.ReleaseComObject(rawBody)
                Next rawBody
            End If

            If result.HasValue Then
                Return result.Value
            Else
                Return BoundingBox.Zero
            End If
        End Function

        Private Function CalculateBoundingBox(ByVal body As Body2) As BoundingBox
            Dim result As BoundingBox?
            ' The body's box is the merge of per-face boxes. A body with no faces leaves result
            ' empty, so result.Value throws InvalidOperationException.
            Dim face As Face2 = CType(body.GetFirstFace, Face2)
            While face IsNot Nothing
                ' GetTessTriangles returns a flat array of floats, nine per triangle: three
                ' vertices of x, y and z.
                Dim triangles As Single() = face.GetTessTriangles(True)
                Dim boundingBox As BoundingBox = CalculateBoundingBoxFromTriangles(triangles)

                If result.HasValue Then
                    result = result.Value.Merge(boundingBox)
                Else
                    result = boundingBox
                End If

                Dim nextFace As Face2 = CType(face.GetNextFace, Face2)
                Marshal.ReleaseComObject(face)
                face = nextFace
            End While

            Return result.Value
        End Function

        Private Function CalculateBoundingBoxFromTriangles(ByVal triangles As Single()) As BoundingBox
            ' Starting at the opposite extremes lets the first vertex replace every bound.
            Dim minX As Single = Single.MaxValue
            Dim minY As Single = Single.MaxValue
            Dim minZ As Single = Single.MaxValue
            Dim maxX As Single = Single.MinValue
            Dim maxY As Single = Single.MinValue
            Dim maxZ As Single = Single.MinValue

            ' Each triangle has three vertices [x,y,z]
            Dim triangleCount As Integer = triangles.Length \ 9 - 1

            ' triangleCount is the last triangle index, not the count. For example, 18 floats give
            ' 18\9-1 = 1, so t runs 0 and 1, and vertex k of triangle t has x at 9t+3k, y at +1
            ' and z at +2. An empty array gives -1, so the loop is skipped and the box keeps the
            ' MaxValue/MinValue extremes.
            For t As Integer = 0 To triangleCount
                ' Sort three items at a time
                maxX = BxfMathUtils.Max(New Single() {triangles(9 * t + 0), triangles(9 * t + 3), triangles(9 * t + 6), maxX})
                minX = BxfMathUtils.Min(New Single() {triangles(9 * t + 0), triangles(9 * t + 3), triangles(9 * t + 6), minX})
                maxY = BxfMathUtils.Max(New Single() {triangles(9 * t + 1), triangles(9 * t + 4), triangles(9 * t + 7), maxY})
                minY = BxfMathUtils.Min(New Single() {triangles(9 * t + 1), triangles(9 * t + 4), triangles(9 * t + 7), minY})
                maxZ = BxfMathUtils.Max(New Single() {triangles(9 * t + 2), triangles(9 * t + 5), triangles(9 * t + 8), maxZ})
                minZ = BxfMathUtils.Min(New Single() {triangles(9 * t + 2), triangles(9 * t + 5), triangles(9 * t + 8), minZ})
            Next t

            Dim bb As New BoundingBox(minX, minY, minZ, maxX, maxY, maxZ)
            Return bb
        End Function

        ''' <summary>
        ''' Finds the edges defined by the specified start and end points (usually from parent edge)
        ''' </summary>
        ''' <param name="part">The part to search.</param>
        ''' <param name="ctx">The context.</param>
        ''' <param name="startPoint">The start point of the edge.</param>
        ''' <param name="endPoint">The end point of the edge.</param>
        ''' <returns>The <see cref="Edge"/> which matches or nothing if no edge was found.</returns>
        <Extension()>
        Public Iterator Function FindEdges(ByVal part As SolidPart, ByVal ctx As SwxContext, ByVal startPoint As Coordinates, ByVal endPoint As Coordinates) As IEnumerable(Of Edge)
            ' Because this is an Iterator function, nothing runs until enumeration starts, so a
            ' Nothing part throws on the first MoveNext, not at the call.
            If part Is Nothing Then Throw New ArgumentNullException("part")
            Dim bodies As Object() = part.Part.GetBodies2(CInt(swBodyType_e.swSolidBody), True)
            If bodies IsNot Nothing Then
                For Each body As IBody2 In bodies
                    Dim edges As Object() = body.GetEdges
                    If edges IsNot Nothing Then
                        For Each rawEdge As Edge In edges
                            If SolidWorksUtils.EdgeMatches(ctx, rawEdge, startPoint, endPoint) Then
                                ' A matching edge is yielded unreleased and the consumer owns it,
                                ' for example CreateChamfer with releaseEdges. Edges that do not
                                ' match are released immediately.
                                Yield rawEdge
                            Else
                                Marshal.ReleaseComObject(rawEdge)
                            End If
                        Next
                    End If
                    ' A body is released only after all of its edges have been tested and yielded.
                    Marshal.ReleaseComObject(body)
                Next
            End If
        End Function

    End Module
End Namespace
