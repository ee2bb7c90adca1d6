' Wraps a document's selection manager so callers can read, filter, enumerate and make selections
' using zero-based indexes and an optional selection mark. Every read turns the zero-based index
' into the one-based position the selection manager uses. Every overload without a mark passes -1,
' which makes the selection manager ignore marks. Selecting goes through one of two paths: the
' object's own select call with a freshly created SelectData carrying the mark, or, for drawing
' views and sheets, SelectByID2 with a type string from the shared lookup table. The instance
' holds a selection manager wrapper and, when built from a ModelDoc2, the model wrapper too.
' Dispose releases these and sets the fields to Nothing, so the instance methods cannot be used
' afterwards.
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Partial Public Class SolidSelection
    Implements IDisposable

#Region "Properties"

    ''' <summary>
    ''' The document that ClearSelection and the view and sheet selections work through. It is set
    ''' once in a constructor and released by Dispose only when _disposeModelDoc is True.
    ''' </summary>
    Private _model As Global.SolidWorks.Interop.sldworks.ModelDoc2
    Public ReadOnly Property Model As Global.SolidWorks.Interop.sldworks.ModelDoc2
        Get
            Return _model
        End Get
    End Property

    ''' <summary>
    ''' Fetched from the model in both constructors. Every read and every SelectData creation goes
    ''' through it, and Dispose releases it whichever constructor ran.
    ''' </summary>
    Private _selectionManager As Global.SolidWorks.Interop.sldworks.SelectionMgr
    Public ReadOnly Property SelectionManager As Global.SolidWorks.Interop.sldworks.SelectionMgr
        Get
            Return _selectionManager
        End Get
    End Property

    ''' <summary>
    ''' Makes Dispose run its release steps at most once; later calls find it True and do nothing.
    ''' </summary>
    Private _disposedValue As Boolean
    ''' <summary>
    ''' True only when the ModelDoc2 constructor ran. The SolidDocument constructor leaves it False,
    ''' so Dispose then leaves the model wrapper alone.
    ''' </summary>
    Private _disposeModelDoc As Boolean

#End Region '  Properties

#Region "Methods"

    ''' <summary>
    ''' Takes over the given model wrapper: Dispose will release both it and the selection manager
    ''' fetched from it. A null model throws before any field is set.
    ''' </summary>
    Public Sub New(ByVal model As Global.SolidWorks.Interop.sldworks.ModelDoc2)
        If model Is Nothing Then
            Throw New ArgumentNullException(NameOf(model))
        Else
            _model = model
            _disposeModelDoc = True

            _selectionManager = model.SelectionManager
        End If
    End Sub

    ''' <summary>
    ''' Borrows the model from the document, so Dispose releases only the selection manager fetched
    ''' here and not the model.
    ''' </summary>
    Public Sub New(ByVal document As SolidDocument)
        If document Is Nothing Then
            Throw New ArgumentNullException(NameOf(document))
        Else
            _model = document.Model

            ' Reads through the Model property, which at this point returns the _model assigned
            ' just above.
            _selectionManager = Me.Model.SelectionManager
        End If
    End Sub

#Region "Selection"

    ''' <summary>
    ''' Zero-based index; mark -1 makes the lookup ignore the mark the item was selected with.
    ''' </summary>
    Public Function GetSelectionPoint(ByVal index As Integer, ByVal inActiveSketchCoordinates As Boolean) As SolidPoint
        Return Me.GetSelectionPoint(index, -1, inActiveSketchCoordinates)
    End Function

    ''' <summary>
    ''' Returns Nothing when the selection manager gives back no coordinates, so callers must check
    ''' the result before using it.
    ''' </summary>
    Public Function GetSelectionPoint(ByVal index As Integer, ByVal selectionMark As Integer, ByVal inActiveSketchCoordinates As Boolean) As SolidPoint
        Dim values As Double()
        If inActiveSketchCoordinates Then
            ' The selection manager counts from 1, so index 0 becomes position 1; the same shift
            ' is applied in every indexed reader and in SetSelectionPoint.
            values = _selectionManager.GetSelectionPointInSketchSpace2(index + 1, selectionMark)
        Else
            values = _selectionManager.GetSelectionPoint2(index + 1, selectionMark)
        End If

        ' Both a missing array and an empty one become Nothing instead of a point; only a
        ' non-empty array is passed to SolidPoint.
        If values IsNot Nothing AndAlso values.Length > 0 Then
            Return New SolidPoint(values)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Mark -1 means the item is looked up regardless of its mark.
    ''' </summary>
    Public Function GetSelectionDrawingView(ByVal index As Integer) As Global.SolidWorks.Interop.sldworks.View
        Return Me.GetSelectionDrawingView(index, -1)
    End Function

    ''' <summary>
    ''' Returns the drawing view that holds the selected item at the zero-based index, shifted to
    ''' the one-based position the selection manager expects.
    ''' </summary>
    Public Function GetSelectionDrawingView(ByVal index As Integer, ByVal selectionMark As Integer) As Global.SolidWorks.Interop.sldworks.View
        Return _selectionManager.GetSelectedObjectsDrawingView2(index + 1, selectionMark)
    End Function

    ''' <summary>
    ''' Mark -1 means the item is addressed regardless of its mark.
    ''' </summary>
    Public Sub SetSelectionPoint(ByVal index As Integer, ByVal point As SolidPoint)
        Me.SetSelectionPoint(index, -1, point)
    End Sub

    ''' <summary>
    ''' Overwrites the recorded pick point of an existing selection item; point must not be Nothing.
    ''' </summary>
    Public Sub SetSelectionPoint(ByVal index As Integer, ByVal selectionMark As Integer, ByVal point As SolidPoint)
        If point Is Nothing Then
            Throw New ArgumentNullException(NameOf(point))
        Else
            ' The point's X, Y and Z are passed as three separate doubles at the one-based
            ' position.
            _selectionManager.SetSelectionPoint2(index + 1, selectionMark, point.X, point.Y, point.Z)
        End If
    End Sub

    ''' <summary>
    ''' Mark -1 means any item at that position is returned, whatever its mark.
    ''' </summary>
    Public Function GetSelection(ByVal index As Integer) As Object
        Return Me.GetSelection(index, -1)
    End Function

    ''' <summary>
    ''' Returns the raw selected object as Object; callers test its type, for example with
    ''' GetSelectionType, before casting.
    ''' </summary>
    Public Function GetSelection(ByVal index As Integer, ByVal selectionMark As Integer) As Object
        Return _selectionManager.GetSelectedObject6(index + 1, selectionMark)
    End Function

    ''' <summary>
    ''' Mark -1 means the type is read regardless of the item's mark.
    ''' </summary>
    Public Function GetSelectionType(ByVal index As Integer) As Global.SolidWorks.Interop.swconst.swSelectType_e
        Return Me.GetSelectionType(index, -1)
    End Function

    ''' <summary>
    ''' The returned enum value is the one the typed GetSelectionList and EnumerateSelection
    ''' overloads compare against.
    ''' </summary>
    Public Function GetSelectionType(ByVal index As Integer, selectionMark As Integer) As Global.SolidWorks.Interop.swconst.swSelectType_e
        Return _selectionManager.GetSelectedObjectType3(index + 1, selectionMark)
    End Function

    ''' <summary>
    ''' Unlike the other readers this one takes no mark; it returns the mark the item was selected
    ''' with, which can then be passed to the mark-taking overloads.
    ''' </summary>
    Public Function GetSelectionMark(ByVal index As Integer) As Integer
        Return _selectionManager.GetSelectedObjectMark(index + 1)
    End Function

    ''' <summary>
    ''' Total number of selected items, since mark -1 counts every item.
    ''' </summary>
    Public Function GetSelectionCount() As Integer
        Return Me.GetSelectionCount(-1)
    End Function

    ''' <summary>
    ''' Counts only the items carrying the given mark. Valid zero-based indexes for the mark-taking
    ''' readers run from 0 to this count minus 1.
    ''' </summary>
    Public Function GetSelectionCount(ByVal selectionMark As Integer) As Integer
        Return _selectionManager.GetSelectedObjectCount2(selectionMark)
    End Function

    ''' <summary>
    ''' Mark -1 collects every selected item.
    ''' </summary>
    Public Function GetSelectionList() As IList(Of Object)
        Return Me.GetSelectionList(-1)
    End Function

    ''' <summary>
    ''' Builds a snapshot list. The loop bound is read once, so items selected afterwards are not
    ''' included, and an empty selection gives an empty list rather than Nothing.
    ''' </summary>
    Public Function GetSelectionList(ByVal selectionMark As Integer) As IList(Of Object)
        Dim list As New List(Of Object)
        ' Runs from 1 to the count inclusive because positions are one-based; a count of 0 skips
        ' the loop.
        For i As Integer = 1 To _selectionManager.GetSelectedObjectCount2(selectionMark)
            list.Add(_selectionManager.GetSelectedObject6(i, selectionMark))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Mark -1 filters only by type, across all marks.
    ''' </summary>
    Public Function GetSelectionList(ByVal selectionType As Global.SolidWorks.Interop.swconst.swSelectType_e) As IList(Of Object)
        Return Me.GetSelectionList(selectionType, -1)
    End Function

    ''' <summary>
    ''' Keeps selection order. Example: for three items of types face, edge, face and a filter of
    ''' faces, positions 1 and 3 are added and the list holds two objects.
    ''' </summary>
    Public Function GetSelectionList(ByVal selectionType As Global.SolidWorks.Interop.swconst.swSelectType_e, ByVal selectionMark As Integer) As IList(Of Object)
        Dim list As New List(Of Object)
        For i As Integer = 1 To _selectionManager.GetSelectedObjectCount2(selectionMark)
            ' The type is read at each position before the object itself, so items of other types
            ' are never fetched.
            If _selectionManager.GetSelectedObjectType3(i, selectionMark) = selectionType Then
                list.Add(_selectionManager.GetSelectedObject6(i, selectionMark))
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Lazy counterpart of GetSelectionList(): nothing is read until enumeration starts. The count
    ''' is read once at that moment, so each enumeration reflects the selection as it then stands.
    ''' </summary>
    Public Iterator Function EnumerateSelection() As IEnumerable(Of Object)
        For i As Integer = 1 To _selectionManager.GetSelectedObjectCount2(-1)
            Yield _selectionManager.GetSelectedObject6(i, -1)
        Next
    End Function

    ''' <summary>
    ''' Mark -1 filters only by type, across all marks.
    ''' </summary>
    Public Function EnumerateSelection(ByVal selectionType As Global.SolidWorks.Interop.swconst.swSelectType_e) As IEnumerable(Of Object)
        Return Me.EnumerateSelection(selectionType, -1)
    End Function

    ''' <summary>
    ''' Lazy counterpart of the typed GetSelectionList: the same type test runs on each position,
    ''' and an item is yielded only as the caller advances.
    ''' </summary>
    Public Iterator Function EnumerateSelection(ByVal selectionType As Global.SolidWorks.Interop.swconst.swSelectType_e, ByVal selectionMark As Integer) As IEnumerable(Of Object)
        For i As Integer = 1 To _selectionManager.GetSelectedObjectCount2(selectionMark)
            If _selectionManager.GetSelectedObjectType3(i, selectionMark) = selectionType Then
                Yield _selectionManager.GetSelectedObject6(i, selectionMark)
            End If
        Next
    End Function

    ''' <summary>
    ''' Works through the model rather than the selection manager, on the same _model that the view
    ''' and sheet selections use.
    ''' </summary>
    Public Sub ClearSelection()
        _model.ClearSelection2(True)
    End Sub

    ''' <summary>
    ''' Mark -1 is passed on to the dispatching overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As Object, ByVal appendSelection As Boolean) As Boolean
        Return SelectObject(toSelect, appendSelection, -1)
    End Function

    ''' <summary>
    ''' Selects an object of any of the kinds that the typed overloads take.
    ''' </summary>
    ''' <exception cref="ArgumentException"><paramref name="toSelect"/> is of no such kind.</exception>
    Public Function SelectObject(ByVal toSelect As Object, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        ' The checks run in this order and the first matching interface wins. IEntity comes last,
        ' so an object that also implements one of the earlier interfaces goes to that more
        ' specific overload. An object that matches none throws ArgumentException.
        If toSelect Is Nothing Then Throw New ArgumentNullException(NameOf(toSelect))
        ' A display dimension is selected through its annotation; see the IDisplayDimension
        ' overload.
        If TypeOf toSelect Is IDisplayDimension Then Return SelectObject(DirectCast(toSelect, IDisplayDimension), appendSelection, selectionMark)
        If TypeOf toSelect Is IComponent2 Then Return SelectObject(DirectCast(toSelect, IComponent2), appendSelection, selectionMark)
        If TypeOf toSelect Is IFeature Then Return SelectObject(DirectCast(toSelect, IFeature), appendSelection, selectionMark)
        If TypeOf toSelect Is ISketchSegment Then Return SelectObject(DirectCast(toSelect, ISketchSegment), appendSelection, selectionMark)
        If TypeOf toSelect Is ISketchPoint Then Return SelectObject(DirectCast(toSelect, ISketchPoint), appendSelection, selectionMark)
        If TypeOf toSelect Is IAnnotation Then Return SelectObject(DirectCast(toSelect, IAnnotation), appendSelection, selectionMark)
        If TypeOf toSelect Is IView Then Return SelectObject(DirectCast(toSelect, IView), appendSelection, selectionMark)
        If TypeOf toSelect Is ISheet Then Return SelectObject(DirectCast(toSelect, ISheet), appendSelection, selectionMark)
        If TypeOf toSelect Is IBreakLine Then Return SelectObject(DirectCast(toSelect, IBreakLine), appendSelection, selectionMark)
        If TypeOf toSelect Is ISilhouetteEdge Then Return SelectObject(DirectCast(toSelect, ISilhouetteEdge), appendSelection, selectionMark)
        If TypeOf toSelect Is IEntity Then Return SelectObject(DirectCast(toSelect, IEntity), appendSelection, selectionMark)
        Throw New ArgumentException("The object cannot be selected.", NameOf(toSelect))
    End Function

    ''' <summary>
    ''' Selects a face, edge or vertex with the given mark.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IEntity, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        ' Each typed overload creates its own SelectData, so the mark set here applies only to
        ' this one call.
        If toSelect Is Nothing Then Throw New ArgumentNullException(NameOf(toSelect))
        Dim selectionData As SelectData = _selectionManager.CreateSelectData()
        selectionData.Mark = selectionMark
        ' With appendSelection False the current selection is replaced; with True the entity is
        ' added to it.
        Dim result As Boolean = toSelect.Select4(appendSelection, selectionData)
        ' The result is held in a local so the SelectData wrapper can be released before
        ' returning; the same pattern repeats in the other SelectData-based overloads.
        Marshal.ReleaseComObject(selectionData)
        Return result
    End Function

    ''' <summary>
    ''' Follows the same SelectData path as the IEntity overload, calling the break line's Select
    ''' method.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IBreakLine, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then Throw New ArgumentNullException(NameOf(toSelect))
        Dim selectionData As SelectData = _selectionManager.CreateSelectData()
        selectionData.Mark = selectionMark
        Dim result As Boolean = toSelect.Select(appendSelection, selectionData)
        Marshal.ReleaseComObject(selectionData)
        Return result
    End Function

    ''' <summary>
    ''' Follows the same SelectData path as the IEntity overload, calling the silhouette edge's
    ''' Select2 method.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As ISilhouetteEdge, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then Throw New ArgumentNullException(NameOf(toSelect))
        Dim selectionData As SelectData = _selectionManager.CreateSelectData()
        selectionData.Mark = selectionMark
        Dim result As Boolean = toSelect.Select2(appendSelection, selectionData)
        Marshal.ReleaseComObject(selectionData)
        Return result
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IDisplayDimension, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    ''' <summary>
    ''' Delegates to the IAnnotation overload with the dimension's annotation and then releases that
    ''' annotation wrapper. The returned flag comes from Annotation.Select3.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IDisplayDimension, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        Dim annotation As Annotation = toSelect.GetAnnotation()
        Dim result As Boolean = SelectObject(CType(annotation, IAnnotation), appendSelection, selectionMark)
        Marshal.ReleaseComObject(annotation)
        Return result
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IEntity, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IComponent2, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As IComponent2, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            Dim selectionData As SelectData = _selectionManager.CreateSelectData()
            selectionData.Mark = selectionMark
            ' The interface is cast to the Component2 class so that Select3 can be called with the
            ' SelectData.
            Dim result As Boolean = CType(toSelect, Component2).Select3(appendSelection, selectionData)
            Marshal.ReleaseComObject(selectionData)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IFeature, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As IFeature, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            ' Features take the mark directly in Select2, so no SelectData is created or released
            ' here.
            Return CType(toSelect, Feature).Select2(appendSelection, selectionMark)
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As ISketchSegment, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As ISketchSegment, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            Dim selectionData As SelectData = _selectionManager.CreateSelectData()
            selectionData.Mark = selectionMark
            ' The interface is cast to the SketchSegment class so that Select4 can take the
            ' SelectData.
            Dim result As Boolean = CType(toSelect, SketchSegment).Select4(appendSelection, selectionData)
            Marshal.ReleaseComObject(selectionData)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As ISketchPoint, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As ISketchPoint, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            Dim selectionData As SelectData = _selectionManager.CreateSelectData()
            selectionData.Mark = selectionMark
            ' The interface is cast to the SketchPoint class so that Select4 can take the
            ' SelectData.
            Dim result As Boolean = CType(toSelect, SketchPoint).Select4(appendSelection, selectionData)
            Marshal.ReleaseComObject(selectionData)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IAnnotation, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As IAnnotation, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            Dim selectionData As SelectData = _selectionManager.CreateSelectData()
            selectionData.Mark = selectionMark
            ' The interface is cast to the Annotation class so that Select3 can take the
            ' SelectData; display dimensions also end up here.
            Dim result As Boolean = CType(toSelect, Annotation).Select3(appendSelection, selectionData)
            Marshal.ReleaseComObject(selectionData)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IView, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As IView, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            ' Drawing views are selected by name through SelectByID2, with the type string
            ' "DRAWINGVIEW" from the lookup table. The coordinates are passed as zero and no
            ' callout is given.
            Dim modelExtension As ModelDocExtension = _model.Extension
            Dim result As Boolean = modelExtension.SelectByID2(toSelect.Name, GetSelectByIdNameBySelectionType(Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDRAWINGVIEWS), 0.0, 0.0, 0.0, appendSelection, selectionMark, Nothing, 0)
            ' The Extension wrapper fetched above is released after the call, whatever the result.
            Marshal.ReleaseComObject(modelExtension)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As ISheet, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    Public Function SelectObject(ByVal toSelect As ISheet, ByVal appendSelection As Boolean, ByVal selectionMark As Integer) As Boolean
        If toSelect Is Nothing Then
            Throw New ArgumentNullException(NameOf(toSelect))
        Else
            ' Uses the same by-name path as drawing views, with the sheet's GetName and the type
            ' string "SHEET".
            Dim modelExtension As ModelDocExtension = _model.Extension
            Dim result As Boolean = modelExtension.SelectByID2(toSelect.GetName, GetSelectByIdNameBySelectionType(Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSHEETS), 0.0, 0.0, 0.0, appendSelection, selectionMark, Nothing, 0)
            Marshal.ReleaseComObject(modelExtension)
            Return result
        End If
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As IBreakLine, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

    ''' <summary>
    ''' Mark -1 is passed on to the mark-taking overload.
    ''' </summary>
    Public Function SelectObject(ByVal toSelect As ISilhouetteEdge, ByVal appendSelection As Boolean) As Boolean
        Return Me.SelectObject(toSelect, appendSelection, -1)
    End Function

#End Region '  Selection

    ''' <summary>
    ''' Releases the selection manager whenever it is set, and the model only when _disposeModelDoc
    ''' is True, setting each field to Nothing. The _disposedValue flag makes any second call a
    ''' no-op.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            If _selectionManager IsNot Nothing Then
                Marshal.ReleaseComObject(_selectionManager)
                _selectionManager = Nothing
            End If
            ' When the instance came from a SolidDocument the flag is False, so that document
            ' keeps a usable model.
            If _disposeModelDoc AndAlso _model IsNot Nothing Then
                Marshal.ReleaseComObject(_model)
                _model = Nothing
            End If

            _disposedValue = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' above.
        Dispose(True)
        ' Tells the runtime that this object needs no finalization once Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub

#Region "Shared Methods"

    ''' <summary>
    ''' Reads the first selected item (position 1, any mark) straight from a model without building
    ''' an instance. The selection manager wrapper fetched here is released before returning, while
    ''' the selected object is returned unreleased.
    ''' </summary>
    Public Shared Function GetSelectedObject(ByVal model As Global.SolidWorks.Interop.sldworks.ModelDoc2) As Object
        Dim selectionManager As Global.SolidWorks.Interop.sldworks.SelectionMgr = model.SelectionManager
        Dim selectedObject As Object = selectionManager.GetSelectedObject6(1, -1)
        Marshal.ReleaseComObject(selectionManager)
        Return selectedObject
    End Function

    ''' <summary>
    ''' Maps a selection type to the type string that SelectByID2 takes, as the view and sheet
    ''' overloads need. For example, swSelDRAWINGVIEWS gives "DRAWINGVIEW" and swSelSHEETS gives
    ''' "SHEET". Several strings differ from the enum name: swSelDATUMLINES gives "REFLINE" and
    ''' swSelEXPLVIEWS gives "EXPLODEVIEWS".
    ''' </summary>
    Public Shared Function GetSelectByIdNameBySelectionType(ByVal selectionType As Global.SolidWorks.Interop.swconst.swSelectType_e) As String
        Select Case selectionType
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEDGES
                Return "EDGE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelFACES
                Return "FACE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelVERTICES
                Return "VERTEX"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDATUMPLANES
                Return "PlANE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDATUMAXES
                Return "AXIS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDATUMPOINTS
                Return "DATUMPOINT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelOLEITEMS
                Return "OLEITEM"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelATTRIBUTES
                Return "ATTRIBUTE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHES
                Return "SKETCH"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHSEGS
                Return "SKETCHSEGMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDRAWINGVIEWS
                Return "DRAWINGVIEW"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelGTOLS
                Return "GTOL"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDIMENSIONS
                Return "DIMENSION"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelNOTES
                Return "NOTE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSECTIONLINES
                Return "SECTIONLINE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDETAILCIRCLES
                Return "DETAILCIRCLE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSECTIONTEXT
                Return "SECTIONTEXT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSHEETS
                Return "SHEET"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOMPONENTS
                Return "COMPONENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelMATES
                Return "MATE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBODYFEATURES
                Return "BODYFEATURE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelREFCURVES
                Return "REFCURVE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXTSKETCHSEGS
                Return "EXTSKETCHSEGMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXTSKETCHPOINTS
                Return "EXTSKETCHPOINT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelHELIX
                Return "HELIX"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelREFSURFACES
                Return "REFSURFACE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCENTERMARKS
                Return "CENTERMARKS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelINCONTEXTFEAT
                Return "INCONTEXTFEAT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelMATEGROUP
                Return "MATEGROUP"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBREAKLINES
                Return "BREAKLINE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelINCONTEXTFEATS
                Return "INCONTEXTFEATS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelMATEGROUPS
                Return "MATEGROUPS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHTEXT
                Return "SKETCHTEXT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSFSYMBOLS
                Return "SFSYMBOL"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDATUMTAGS
                Return "DATUMTAG"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOMPPATTERN
                Return "COMPPATTERN"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelWELDS
                Return "WELD"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCTHREADS
                Return "CTHREAD"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDTMTARGS
                Return "DTMTARG"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelPOINTREFS
                Return "POINTREF"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDCABINETS
                Return "DCABINET"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXPLVIEWS
                Return "EXPLODEVIEWS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXPLSTEPS
                Return "EXPLODESTEPS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXPLLINES
                Return "EXPLODELINES"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSILHOUETTES
                Return "SILHOUETTE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCONFIGURATIONS
                Return "CONFIGURATIONS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelARROWS
                Return "VIEWARROW"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelZONES
                Return "ZONES"
            ' Most strings are single upper-case words, but a few contain a hyphen, a space or an
            ' underscore, as here and in the picture body and simulation element cases; they must
            ' be kept exactly as written.
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelREFEDGES
                Return "REFERENCE-EDGE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBOMS
                Return "BOM"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEQNFOLDER
                Return "EQNFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHHATCH
                Return "SKETCHHATCH"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelIMPORTFOLDER
                Return "IMPORTFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelVIEWERHYPERLINK
                Return "HYPERLINK"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCUSTOMSYMBOLS
                Return "CUSTOMSYMBOLS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOORDSYS
                Return "COORDSYS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDATUMLINES
                Return "REFLINE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBOMTEMPS
                Return "BOMTEMP"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelROUTEPOINTS
                Return "ROUTEPOINT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCONNECTIONPOINTS
                Return "CONNECTIONPOINT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelPOSGROUP
                Return "POSGROUP"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBROWSERITEM
                Return "BROWSERITEM"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelFABRICATEDROUTE
                Return "ROUTEFABRICATED"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHPOINTFEAT
                Return "SKETCHPOINTFEAT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelLIGHTS
                Return "LIGHTS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSURFACEBODIES
                Return "SURFACEBODY"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSOLIDBODIES
                Return "SOLIDBODY"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelFRAMEPOINT
                Return "FRAMEPOINT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelMANIPULATORS
                Return "MANIPULATOR"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelPICTUREBODIES
                Return "PICTURE BODY"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelLEADERS
                Return "LEADER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDOWELSYMS
                Return "DOWELSYM"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEXTSKETCHTEXT
                Return "EXTSKETCHTEXT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBLOCKINST
                Return "BLOCKINST"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelFTRFOLDER
                Return "FTRFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHREGION
                Return "SKETCHREGION"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSKETCHCONTOUR
                Return "SKETCHCONTOUR"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBOMFEATURES
                Return "BOMFEATURE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelANNOTATIONTABLES
                Return "ANNOTATIONTABLES"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBLOCKDEF
                Return "BLOCKDEF"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCENTERMARKSYMS
                Return "CENTERMARKSYMS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSIMULATION
                Return "SIMULATION"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSIMELEMENT
                Return "SIMULATION_ELEMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCENTERLINES
                Return "CENTERLINE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelHOLETABLEFEATS
                Return "HOLETABLE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelHOLETABLEAXES
                Return "HOLETABLEAXIS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelWELDMENT
                Return "WELDMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSUBWELDFOLDER
                Return "SUBWELDMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelREVISIONTABLE
                Return "REVISIONTABLE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSUBSKETCHINST
                Return "SUBSKETCHINST"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelWELDMENTTABLEFEATS
                Return "WELDMENTTABLE"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelBODYFOLDER
                Return "BDYFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelREVISIONTABLEFEAT
                Return "REVISIONTABLEFEAT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelWELDBEADS3
                Return "WELDBEADS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelEMBEDLINKDOC
                Return "EMBEDLINKDOC"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelJOURNAL
                Return "JOURNAL"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelDOCSFOLDER
                Return "DOCSFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOMMENTSFOLDER
                Return "COMMENTSFOLDER"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCOMMENT
                Return "COMMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelCAMERAS
                Return "CAMERAS"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelMATESUPPLEMENT
                Return "MATESUPPLEMENT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelANNOTATIONVIEW
                Return "ANNVIEW"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelGENERALTABLEFEAT
                Return "GENERALTABLEFEAT"
            Case Global.SolidWorks.Interop.swconst.swSelectType_e.swSelSUBSKETCHDEF
                Return "SUBSKETCHDEF"
            ' Any type not listed above has no string and throws NotSupportedException, so only
            ' types that appear in this Select Case can be passed.
            Case Else
                Throw New NotSupportedException(My.Resources.NoStringEquivalentForEnumValue)
        End Select
    End Function

#End Region '  Shared Methods

#End Region '  Methods

End Class
