' SolidWorks helpers for the importer. They wrap an open document in a typed DocumentWrapper,
' create new parts and assemblies with the visibility the BxfContext asks for, and test whether a
' model edge lies along a given line segment. EdgeMatches builds direction vectors with
' CreateVector, normalizes them through the SolidWorks math utility and compares them. It releases
' each COM vector as soon as it is no longer needed.
Imports System
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.Util
Imports Evvovo.Cape.SolidWorks.Util
Imports SW = SolidWorks.Interop.sldworks
Imports SWC = SolidWorks.Interop.swconst

Namespace Util

    Friend NotInheritable Class SolidWorksUtils

        Private Sub New()
        End Sub

        Public Shared Function CreateDocumentWrapper(ByVal document As SolidDocument) As IDocumentWrapper
            If document Is Nothing Then Throw New ArgumentNullException("document")
            ' The document is checked in the order part, assembly, drawing, and any other document
            ' type is rejected with an ArgumentException.
            Dim part = TryCast(document, SolidPart)
            If part IsNot Nothing Then Return New DocumentWrapper(Of SolidPart)(part)
            Dim assembly = TryCast(document, SolidAssembly)
            If assembly IsNot Nothing Then Return New DocumentWrapper(Of SolidAssembly)(assembly)
            Dim drawing = TryCast(document, SolidDrawing)
            If drawing IsNot Nothing Then Return New DocumentWrapper(Of SolidDrawing)(drawing)
            Throw New ArgumentException("Unsupported document type.", "document")
        End Function

        Public Shared Function CreateNewAssembly(ByVal ctx As BxfContext) As DocumentWrapper(Of SolidAssembly)
            Return CreateNewDocument(Of SolidAssembly)(ctx, SWC.swDocumentTypes_e.swDocASSEMBLY)
        End Function

        Public Shared Function CreateNewPart(ByVal ctx As BxfContext) As DocumentWrapper(Of SolidPart)
            Return CreateNewDocument(Of SolidPart)(ctx, SWC.swDocumentTypes_e.swDocPART)
        End Function

        Private Shared Function CreateNewDocument(Of T As SolidDocument)(ByVal ctx As BxfContext, ByVal documentType As SWC.swDocumentTypes_e) As DocumentWrapper(Of T)
            If ctx Is Nothing Then Throw New ArgumentNullException("ctx")
            ' DirectCast throws an InvalidCastException if the created document is not of type T.
            Dim document = DirectCast(ctx.SWApp.CreateNewDocument(documentType), T)
            ' Visible documents are shown, and hidden ones have graphics updates switched off
            ' instead.
            If ctx.CreateVisible Then
                document.Model.Visible = True
            Else
                document.ToggleGraphicsUpdate(False)
            End If
            Return New DocumentWrapper(Of T)(document)
        End Function

        Private Shared Function CreateVector(ByVal ctx As SwxContext, ByVal startPoint As Coordinates, ByVal endPoint As Coordinates) As SW.MathVector
            ' Direction from start to end, e.g. going from (1,2,3) to (4,6,3) gives the vector
            ' (3,4,0).
            Return ctx.Math.CreateVector(New Double() {endPoint.X - startPoint.X, endPoint.Y - startPoint.Y, endPoint.Z - startPoint.Z})
        End Function

        Private Shared Function VectorEqualsOrZeroLength(ByVal first As SW.MathVector, ByVal reference As SW.MathVector) As Boolean
            ' Accepts either a normalized vector whose length is numerically zero or one equal to
            ' the reference, within the BxfMathUtils tolerances.
            Return BxfMathUtils.NumberEquals(first.GetLength(), 0) OrElse BxfMathUtils.VectorEquals(first, reference)
        End Function

        ''' <summary>
        ''' True when the edge is parallel to start→end in either orientation, edgeStart lies at
        ''' or beyond startPoint along that direction, and endPoint lies at or beyond edgeEnd.
        ''' </summary>
        Public Shared Function EdgeMatches(ByVal ctx As SwxContext, ByVal edge As SW.Edge, ByVal startPoint As Coordinates, ByVal endPoint As Coordinates) As Boolean
            Dim swStartVertex As SW.Vertex = edge.GetStartVertex()
            If swStartVertex Is Nothing Then Return False

            Dim swEndVertex As SW.Vertex = edge.GetEndVertex()
            If swEndVertex Is Nothing Then Return False

            Dim edgeStart As New Coordinates(swStartVertex.GetPoint())
            Dim edgeEnd As New Coordinates(swEndVertex.GetPoint())
            ' The coordinates have already been copied out, so the vertex COM objects can be
            ' released right away.
            Marshal.ReleaseComObject(swStartVertex)
            Marshal.ReleaseComObject(swEndVertex)

            ' With both edges having the correct direction, the normalized vectors have to be equal.
            Dim expectedEdgeVector As SW.MathVector = CreateVector(ctx, startPoint, endPoint)
            Dim actualEdgeVector As SW.MathVector = CreateVector(ctx, edgeStart, edgeEnd)
            Dim expectedEdgeNormal As SW.MathVector = expectedEdgeVector.Normalise()
            Dim actualEdgeNormal As SW.MathVector = actualEdgeVector.Normalise()

            Marshal.ReleaseComObject(expectedEdgeVector)
            Marshal.ReleaseComObject(actualEdgeVector)

            ' Example: the segment (0,0,0) to (10,0,0) and an edge running from (8,0,0) to (2,0,0)
            ' give the normals (1,0,0) and (-1,0,0). These differ, so the flipped test below
            ' applies.
            If Not SolidMath.VectorEquals(expectedEdgeNormal, actualEdgeNormal) Then
                ' Check for flipped direction.
                Dim flippedNormal As SW.MathVector = actualEdgeNormal.Scale(-1)

                If SolidMath.VectorEquals(expectedEdgeNormal, flippedNormal) Then
                    ' Swapping makes edgeStart the end nearer to startPoint along the expected
                    ' direction; in the example, edgeStart becomes (2,0,0) and edgeEnd becomes
                    ' (8,0,0).
                    Dim tmp As Coordinates = edgeEnd
                    edgeEnd = edgeStart
                    edgeStart = tmp
                Else
                    Marshal.ReleaseComObject(flippedNormal)
                    Marshal.ReleaseComObject(actualEdgeNormal)
                    Marshal.ReleaseComObject(expectedEdgeNormal)
                    Return False
                End If

                Marshal.ReleaseComObject(flippedNormal)
            End If

            ' expectedEdgeNormal is kept alive because it is the reference for the containment
            ' test below, and it is released only just before returning.
            Marshal.ReleaseComObject(actualEdgeNormal)

            ' Once we know that the edge has the correct direction, but check if the points are matching.
            ' If they are collinear they will not have the same normalized vector.
            Dim expectedStartVector As SW.MathVector = CreateVector(ctx, startPoint, edgeStart)
            Dim expectedEndVector As SW.MathVector = CreateVector(ctx, edgeEnd, endPoint)
            Dim normalStart As SW.MathVector = expectedStartVector.Normalise()
            Dim normalEnd As SW.MathVector = expectedEndVector.Normalise()

            Marshal.ReleaseComObject(expectedStartVector)
            Marshal.ReleaseComObject(expectedEndVector)

            ' In the example, startPoint to edgeStart is (2,0,0) and edgeEnd to endPoint is
            ' (2,0,0). Both normalize to (1,0,0), so the edge matches. An edge from (-1,0,0) to
            ' (5,0,0) fails, because startPoint to edgeStart points along (-1,0,0).
            Dim result As Boolean = VectorEqualsOrZeroLength(normalStart, expectedEdgeNormal) AndAlso _
                VectorEqualsOrZeroLength(normalEnd, expectedEdgeNormal)

            Marshal.ReleaseComObject(normalStart)
            Marshal.ReleaseComObject(normalEnd)

            Marshal.ReleaseComObject(expectedEdgeNormal)
            Return result
        End Function
    End Class

End Namespace
