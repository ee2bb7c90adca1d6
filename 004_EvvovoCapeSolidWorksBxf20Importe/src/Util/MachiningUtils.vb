Imports System.Runtime.InteropServices
Imports log4net
Imports SolidWorks.Interop.sldworks
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings

Namespace Util
    Public NotInheritable Class MachiningUtils

        Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(MachiningUtils))

        ''' <summary>
        ''' The private constructor and the NotInheritable class together leave only the shared
        ''' members usable, so callers never create an instance.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Coordinates go straight to CreateLine without unit translation. EditSketch in Finally
        ''' runs even when CreateLine throws.
        ''' </summary>
        Public Shared Sub DrawEdge(part As SolidPart, startPoint As Coordinates, endPoint As Coordinates)
            Dim sketchMan = part.Model.SketchManager
            ' The line is created inside a 3D sketch, so its start and end points are placed by
            ' their X, Y and Z values rather than being projected onto a sketch plane.
            sketchMan.Insert3DSketch(True)
            Try
                Dim sketchSegment = sketchMan.CreateLine(startPoint.X, startPoint.Y, startPoint.Z, endPoint.X, endPoint.Y, endPoint.Z)
                ' The segment reference is not returned, so it is released at once; the line
                ' itself stays in the sketch.
                Marshal.ReleaseComObject(sketchSegment)
            Finally
                part.Model.EditSketch()
                ' The sketch manager from part.Model is released after EditSketch has run, so its
                ' COM reference is not held past this call, whether or not CreateLine succeeded.
                Marshal.ReleaseComObject(sketchMan)
            End Try
        End Sub

        <Obsolete>
        Public Shared Function FindEdges(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, machining As IEdgeMachining, transform As IMathTransform) As IEnumerable(Of Edge)
            ' Edge start point and distance are translated to SOLIDWORKS units here.
            Return FindEdges(ctx, part, ctx.UnitTranslator.TranslateToSwx(machining.EdgeStartPoint), machining.GetEdgeOrientation(), ctx.UnitTranslator.TranslateToSwx(machining.EdgeDistance), EdgePointType.FirstPoint, transform)
        End Function

        <Obsolete>
        Public Shared Function FindEdges(ctx As ImportContext, part As SolidPart, startPoint As Coordinates, orientation As Coordinates, distance As Double, pointType As EdgePointType, transform As IMathTransform) As IEnumerable(Of Edge)
            ' ctx.BxfContext must be a SwxContext, or DirectCast throws InvalidCastException.
            Dim points = BxfMathUtils.CalculateDistancePoints(DirectCast(ctx.BxfContext, SwxContext), transform, orientation, distance, pointType)
            ' The two points from CalculateDistancePoints become the search pair for
            ' part.FindEdges, and its edges are returned unchanged.
            Return part.FindEdges(DirectCast(ctx.BxfContext, SwxContext), points.Item1, points.Item2)
        End Function

        ''' <summary>
        ''' Group links come before individual links.
        ''' </summary>
        Public Shared Function EnumerateRelatedMachiningLinks(machiningHolder As IRelatedMachiningHolder, dissolveGroups As Boolean) As IEnumerable(Of IMachiningLink)
            Return Enumerable.Concat(Of IMachiningLink)(machiningHolder.RelatedMachiningGroupLinks, machiningHolder.RelatedMachiningLinks)
        End Function

        Public Shared Function EnumerateMachiningLinks(machiningHolder As IMachiningHolder, dissolveGroups As Boolean) As IEnumerable(Of IMachiningLink)
            ' Concat is lazy, so both collections on the holder are read only when the result is
            ' enumerated, and group links come first, then individual links.
            Return Enumerable.Concat(Of IMachiningLink)(machiningHolder.MachiningGroupLinks, machiningHolder.MachiningLinks)
        End Function

        ''' <summary>
        ''' Includes every link, unfiltered.
        ''' </summary>
        Public Shared Function EnumerateMachinings(ctx As ImportContext, machiningHolder As IMachiningHolder, dissolveGroups As Boolean) As IEnumerable(Of IMachiningComponent)
            ' Passing ToTrue as the predicate makes every link pass the Where filter, so this
            ' overload yields one machining per link.
            Return EnumerateMachinings(ctx, machiningHolder, dissolveGroups, AddressOf EnumerableUtils.ToTrue(Of IMachiningLink))
        End Function

        Public Shared Iterator Function EnumerateMachinings(ctx As ImportContext, machiningHolder As IMachiningHolder, dissolveGroups As Boolean, predicate As Func(Of IMachiningLink, Boolean)) As IEnumerable(Of IMachiningComponent)
            ' Lazy: links are read and GetMachiningInstance is called only as the result is
            ' enumerated.
            For Each ml As IMachiningLink In EnumerateMachiningLinks(machiningHolder, dissolveGroups).Where(predicate)
                ' Each yielded component comes from a single link that passed the predicate, in
                ' the order from EnumerateMachiningLinks, so machinings from group links come
                ' before those from individual links.
                Yield ml.GetMachiningInstance(ctx)
            Next
        End Function

    End Class
End Namespace
