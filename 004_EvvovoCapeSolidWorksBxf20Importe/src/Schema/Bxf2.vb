' Defines XML-serializable schema classes for a bxf2 document and, for the machining types, the
' steps that turn their attributes into SolidWorks geometry. Cut, Chamfer, Drilling and Groove
' inherit Machining and override ApplyTo. Each ApplyTo parses its stored orientation strings with
' Coords.Parse, converts lengths through ctx.UnitTranslator, and then calls SolidPart or helper
' utilities to build planes, sketches or features. COM objects obtained along the way are released
' with Marshal.ReleaseComObject. Article and CabinetGroup inherit ReferenceableBXFObject, and
' CabinetGroup imports itself as an assembly whose components come from its cabinet links.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinings
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Machinigs
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Evvovo.Cape.Util
Imports Coords = Evvovo.Cape.SolidWorks.Bxf20.Importer.Util.Coordinates

Imports Evvovo.Cape
Imports Evvovo.Cape.SolidWorks
Imports Evvovo.Cape.SolidWorks.Extensions
Imports Evvovo.Cape.SolidWorks.Util.Windows

Namespace Schema
	<Serializable,
	 System.Xml.Serialization.XmlIncludeAttribute(GetType(CutTemplate)),
	 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
	 DesignerCategory("code"),
	 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
	 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
	Public Class Cut
		Inherits Machining

		''' <summary>
		''' Shared logger for the debug trace in ApplyTo; the IsDebugEnabled guard skips message
		''' formatting when debug output is off.
		''' </summary>
		Private Shared ReadOnly _log As log4net.ILog = CapeLog.GetLogger(GetType(Cut))

		Public Sub New()
		End Sub

		''' <summary>
		''' Reachable from derived types such as CutTemplate, which the XmlInclude attribute lets
		''' the serializer substitute for Cut. All four values are set as given, with no validation.
		''' </summary>
		Protected Sub New(originalSize As Double, originalSizeSpecified As Boolean, finalSize As Double, orientation As String)
			Me.Orientation = orientation
			Me.OriginalSizeSpecified = originalSizeSpecified
			Me.OriginalSize = originalSize
			Me.FinalSize = finalSize
		End Sub

		Public Overrides ReadOnly Property DisplayTypeName As String
			Get
				Return My.Resources.BxfTypeCut
			End Get
		End Property

		''' <summary>
		''' The plane origin is the unit cut orientation scaled by FinalSize in SolidWorks units.
		''' For example, orientation "0 0 1" with FinalSize 18 gives a point 18 translated units
		''' along Z. GetOrCreatePlane builds or reuses a plane through that point with that
		''' orientation, and CutBySurface then cuts the part with it.
		''' </summary>
		Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
			Dim finalCutSize = FinalSize
			Dim cutOrientation As IMathVector = ctx.UnitTranslator.TranslateToSwxUnitVector(ctx.BxfContext, Coords.Parse(Me.Orientation))
			Dim cutPlaneOrigin As IMathVector = cutOrientation.Scale(ctx.UnitTranslator.TranslateToSwx(finalCutSize))
			Dim swxCutPlaneOrigin As IMathVector = cutPlaneOrigin.MultiplyTransform(transform)

			' The coordinates are copied out of the COM vector's ArrayData before the vector is
			' released, so the origin stays usable after the release.
			Dim bxfCutPlaneOrigin = New Coords(cutPlaneOrigin.ArrayData)
			Marshal.ReleaseComObject(swxCutPlaneOrigin)
			Marshal.ReleaseComObject(cutPlaneOrigin)

			If _log.IsDebugEnabled Then _log.DebugFormat("Creating a cut plane in '{0}' at {1}.", part, bxfCutPlaneOrigin)
			Try
				Dim created As Boolean
				' created reports whether a new plane was made; CutBySurface receives its
				' negation, so a reused plane is passed True and a new one False.
				Dim cuttingPlane = part.GetOrCreatePlane(ctx.BxfContext, cutOrientation, bxfCutPlaneOrigin, created)
				' The nested Try blocks release the plane even if the cut fails, and release
				' cutOrientation even if GetOrCreatePlane itself throws.
				Try
					part.CutBySurface(cuttingPlane, Not created)
				Finally
					Marshal.ReleaseComObject(cuttingPlane)
				End Try
			Finally
				Marshal.ReleaseComObject(cutOrientation)
			End Try
		End Sub

		<System.Xml.Serialization.XmlAttributeAttribute("orientation")>
		Public Property Orientation As String

		<System.Xml.Serialization.XmlAttributeAttribute("originalSize")>
		Public Property OriginalSize As Double

		''' <summary>
		''' Follows the XmlSerializer "Specified" convention: when False, the originalSize attribute
		''' is left out on write; on read it becomes True only if the attribute was present.
		''' </summary>
		<System.Xml.Serialization.XmlIgnoreAttribute()>
		Public Property OriginalSizeSpecified As Boolean

		<System.Xml.Serialization.XmlAttributeAttribute("finalSize")>
		Public Property FinalSize As Double
	End Class
End Namespace


Namespace Schema
<Serializable,
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 DesignerCategory("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Article
	Inherits ReferenceableBXFObject

	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private componentNumbersField As Collection(Of String)

    ''' <summary>
    ''' The collection is created up front so ComponentNumbers is never Nothing and the serializer
    ''' can add items through the read-only property.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.componentNumbersField = New Collection(Of String)
    End Sub

	Public Overrides ReadOnly Property DisplayTypeName As String
		Get
			Return My.Resources.BxfTypeArticle
		End Get
	End Property

	''' <summary>
	''' Prefers ItemNumber and falls back to ArticleNumber when it is Nothing or empty. For example,
	''' ItemNumber "" with ArticleNumber "A1" yields "A1".
	''' </summary>
	Public Overrides ReadOnly Property DisplayName As String
		Get
			Return If(String.IsNullOrEmpty(ItemNumber), ArticleNumber, ItemNumber)
		End Get
	End Property

	''' <summary>
	''' Articles cannot be linked; every call throws, and the Obsolete mark flags such calls at
	''' compile time.
	''' </summary>
	<Obsolete("Not supported.")>
	Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
		Throw New NotSupportedException("Cannot create transformable links to articles.")
	End Function

	<System.Xml.Serialization.XmlElementAttribute("material")>
	Public Property Material As String

	<System.Xml.Serialization.XmlArrayAttribute("componentNumbers"), _
	 System.Xml.Serialization.XmlArrayItemAttribute("componentNumber", IsNullable:=False)>
	Public ReadOnly Property ComponentNumbers As Collection(Of String)
		Get
			Return componentNumbersField
		End Get
	End Property

	<System.Xml.Serialization.XmlAttributeAttribute("itemNumber")>
	Public Property ItemNumber As String

	<System.Xml.Serialization.XmlAttributeAttribute("articleNumber")>
	Public Property ArticleNumber As String

	''' <summary>
	''' Held as a string because XmlSerializer maps the XML Schema integer type, which has no fixed
	''' range, to String.
	''' </summary>
	<System.Xml.Serialization.XmlAttributeAttribute("totalQuantity", DataType:="integer")>
	Public Property TotalQuantity As String

End Class
End Namespace

Namespace Schema
<Serializable,
 AllowedInScene,
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 DesignerCategory("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class CabinetGroup
	Inherits ReferenceableBXFObject
	Implements IImportableAndReferenceable

	<DebuggerBrowsable(DebuggerBrowsableState.Never)>
	Private cabinetLinksField As Collection(Of CabinetLink)

    Public Sub New()
        MyBase.New()
        Me.cabinetLinksField = New Collection(Of CabinetLink)
    End Sub

	Public Overrides ReadOnly Property DisplayTypeName As String
		Get
			Return My.Resources.BxfTypeCabinetGroup
		End Get
	End Property

	''' <summary>
	''' Hands assembly creation to ImportUtils.CreateAssembly, passing CreateParts as the source of
	''' the component instances to place.
	''' </summary>
	Public Function Import(ctx As ImportContext) As IDocumentWrapper Implements IImportableAndReferenceable.Import
		Return ImportUtils.CreateAssembly(ctx, Me, AddressOf CreateParts)
	End Function

	''' <summary>
	''' The link refers to this group by its Id and carries the supplied transforms.
	''' </summary>
	Public Overrides Function CreateLink(idFactory As IIDFactory, ParamArray transforms() As Transformation) As ITransformableReferencingLink
		Return New CabinetGroupLink(Id, transforms)
	End Function

	''' <summary>
	''' XmlSerializer "Specified" convention for the array: when no links exist, the cabinetLinks
	''' element is not written.
	''' </summary>
	<DebuggerBrowsable(DebuggerBrowsableState.Never), EditorBrowsable(EditorBrowsableState.Never)>
	Public ReadOnly Property CabinetLinksSpecified As Boolean
		Get
			Return CabinetLinks.Count <> 0
		End Get
	End Property

	<System.Xml.Serialization.XmlArrayAttribute("cabinetLinks"), _
	 System.Xml.Serialization.XmlArrayItemAttribute("cabinetLink", IsNullable:=False)>
	Public ReadOnly Property CabinetLinks As Collection(Of CabinetLink)
		Get
			Return cabinetLinksField
		End Get
	End Property

	''' <summary>
	''' Lazy iterator: each link is imported as a Cabinet only when the caller requests the next
	''' item. Cancellation is checked before each link and ends the sequence early. Links whose
	''' import returns Nothing are skipped, so fewer instances than links may be yielded.
	''' </summary>
	Private Iterator Function CreateParts(ctx As ImportContext) As IEnumerable(Of ImportedComponentInstance)
		For Each link In CabinetLinks
			If ctx.IsCanceled Then Exit For

			Dim importedLink = ImportUtils.ImportLinked(ctx, link, GetType(Cabinet))
			If importedLink Is Nothing Then Continue For

			Yield importedLink
		Next
	End Function
End Class
End Namespace

Namespace Schema
<Serializable,
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 DesignerCategory("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Chamfer
	Inherits Machining
	Implements IEdgeMachining

	Public Overrides ReadOnly Property DisplayTypeName As String
		Get
			Return My.Resources.BxfTypeChamfer
		End Get
	End Property

    ''' <summary>
    ''' MachiningUtils.FindEdges receives this chamfer as the IEdgeMachining source of length, start
    ''' point and orientation. The chamfer is then built on those edges, sized by Distance1
    ''' converted to SolidWorks units.
    ''' </summary>
    Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
        Dim edgesToMachine = MachiningUtils.FindEdges(ctx, target, part, edge, Me, transform)
        part.CreateChamfer(edgesToMachine, ctx.UnitTranslator.TranslateToSwx(Distance1), True)
    End Sub

    ''' <summary>
    ''' Reports Length, which stays PositiveInfinity when no length attribute is read.
    ''' </summary>
    Private ReadOnly Property IEdgeMachining_EdgeDistance As Double Implements IEdgeMachining.EdgeDistance
        Get
            Return Length
        End Get
    End Property

    ''' <summary>
    ''' The edge start point is always the origin.
    ''' </summary>
    Private ReadOnly Property IEdgeMachining_EdgeStartPoint As Coordinates Implements IEdgeMachining.EdgeStartPoint
        Get
            Return Coords.Zero
        End Get
    End Property

    Private Function IEdgeMachining_GetEdgeOrientation() As Coordinates Implements IEdgeMachining.GetEdgeOrientation
        Return Me.GetOrientation()
    End Function


    Public Function GetOrientation() As Coordinates
        Return Coords.Parse(LengthOrientation)
    End Function

    ''' <summary>
    ''' Length starts at PositiveInfinity, matching its DefaultValue. The serializer therefore omits
    ''' the attribute on write while it is unchanged, and an absent attribute keeps this value on
    ''' read.
    ''' </summary>
    Public Sub New()
        Length = Double.PositiveInfinity
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute("distance1")>
	Public Property Distance1 As Double

	<System.Xml.Serialization.XmlAttributeAttribute("distance2")>
	Public Property Distance2 As Double

	<System.Xml.Serialization.XmlAttributeAttribute("length")>
	<DefaultValue(Double.PositiveInfinity)>
	Public Property Length As Double

	<System.Xml.Serialization.XmlAttributeAttribute("lengthOrientation")>
	Public Property LengthOrientation As String

	<System.Xml.Serialization.XmlAttributeAttribute("distance1Orientation")>
	Public Property Distance1Orientation As String

	<System.Xml.Serialization.XmlAttributeAttribute("distance2Orientation")>
	Public Property Distance2Orientation As String


End Class
End Namespace

Namespace Schema
<Serializable,
 MachiningCollector(GetType(ExtrudingCollector(Of Drilling))),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 DesignerCategory("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Drilling
	Inherits Machining
	Implements IExtrudingMachining, IEquatable(Of Drilling)

	Public Overrides ReadOnly Property DisplayTypeName As String
		Get
			Return My.Resources.BxfTypeDrilling
		End Get
	End Property

	''' <summary>
	''' Exposes Depth as the cut depth.
	''' </summary>
	Private ReadOnly Property IExtrudingMachining_CutDepth As Double Implements IExtrudingMachining.CutDepth
		Get
			Return Depth
		End Get
	End Property

	''' <summary>
	''' Me.New applies the default "0 0 -1" orientation first. Radius is checked before depth, and
	''' zero or negative values throw; for example, New(4, 0) fails on depth.
	''' </summary>
	Public Sub New(radius As Double, depth As Double)
		Me.New
		If radius <= 0 Then Throw New ArgumentOutOfRangeException("radius", My.Resources.ValueMustBeGreaterZero)
		If depth <= 0 Then Throw New ArgumentOutOfRangeException("depth", My.Resources.ValueMustBeGreaterZero)

		Me.Radius = radius
		Me.Depth = depth
	End Sub

	''' <summary>
	''' The orientation is stored in its ToString form, which GetOrientation later reads back with
	''' Coords.Parse.
	''' </summary>
	Public Sub New(radius As Double, depth As Double, orientation As Coords)
		Me.New(radius, depth)
		Me.DepthOrientation = orientation.ToString()
	End Sub

	Public Function GetOrientation() As Coords Implements ISketchedMachining.GetOrientation
		Return Coords.Parse(DepthOrientation)
	End Function

	''' <summary>
	''' Draws the hole outline as a circle at insertPoint with the radius converted to SolidWorks
	''' units. A nonzero Z only adds a warning message, and drawing still proceeds. If the circle
	''' cannot be made, a red point (colour converted to an OLE value) marks the spot, the manager
	''' is released, and a SolidWorksException is thrown.
	''' </summary>
	Public Sub DrawToSketch(ctx As ImportContext, part As SolidPart, sketch As ISketch, insertPoint As Coords) Implements ISketchedMachining.DrawToSketch
		If Not BxfMathUtils.NumberEquals(insertPoint.Z, 0) Then
			ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Warning, String.Format(My.Resources.DrillingZCoordinateNotZero, Id, insertPoint.Z))
		End If

		Dim manager As ISketchManager = part.Model.SketchManager

		Dim circle As ISketchSegment = manager.CreateCircleByRadius(insertPoint.X, insertPoint.Y, insertPoint.Z, ctx.UnitTranslator.TranslateToSwx(Radius))

		If circle Is Nothing Then
			Dim constructionPoint = manager.CreatePoint(insertPoint.X, insertPoint.Y, insertPoint.Z)
			If constructionPoint IsNot Nothing Then
				constructionPoint.Color = ColorTranslator.ToOle(Color.Red)
				Marshal.ReleaseComObject(constructionPoint)
			End If

			Marshal.ReleaseComObject(manager)
			Throw New SolidWorksException(My.Resources.FailedToDrawCircle)
		End If
		Marshal.ReleaseComObject(circle)

		Marshal.ReleaseComObject(manager)
	End Sub

	''' <summary>
	''' Creates a sketch facing the drilling direction, which also reports whether that direction is
	''' reversed. The circle is drawn at the root point derived from the transform. The active
	''' sketch is then cut to Depth, with the cut direction flag set to the negation of isReversed.
	''' </summary>
	Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
		Dim direction = GetOrientation()

		Dim isReversed As Boolean

		Dim cutSketch = part.CreateSketch(ctx, direction, transform, isReversed)
		Dim insertPoint = BxfMathUtils.GetRootPoint(ctx.BxfContext, transform, cutSketch)

		' SW has a bug which slows down the selection in the model or drawing windows.
		' We suppress this bug for the time of the sketch update.
		part.ToggleSketchUpdate(False)
		Try

			DrawToSketch(ctx, part, cutSketch, insertPoint)

		Finally

			' The sketch is released and sketch updating is re-enabled in Finally, so a failed
			' draw does not leave updates switched off.
			Marshal.ReleaseComObject(cutSketch)
			part.ToggleSketchUpdate(True)

		End Try

		' The cut acts on the active sketch, so it must follow the drawing step; the returned
		' feature is released straight away.
		Dim cutFeat = part.CutActiveSketch(ctx.UnitTranslator.TranslateToSwx(Depth), Not isReversed)
		Marshal.ReleaseComObject(cutFeat)
	End Sub

	''' <summary>
	''' Hashes the same three values that Equals compares, keeping equal drillings on equal hashes.
	''' Orientation counts as a string, so "0 0 -1" and "0 0 -1.0" differ.
	''' </summary>
	Public Overrides Function GetHashCode() As Integer
		Return New With {Key .R = Radius, Key .D = Depth, Key .OrientD = DepthOrientation}.GetHashCode()
	End Function

	Public Overrides Function Equals(obj As Object) As Boolean
		Dim other = TryCast(obj, Drilling)

		If (other IsNot Nothing) Then Return Equals(other)
		Return False
	End Function

	''' <summary>
	''' Radius and Depth are compared for exact Double equality, with no tolerance.
	''' </summary>
	Public Overloads Function Equals(other As Drilling) As Boolean Implements IEquatable(Of Drilling).Equals
		Return Radius = other.Radius AndAlso Depth = other.Depth AndAlso
				Me.DepthOrientation = other.DepthOrientation
	End Function

	''' <summary>
	''' Any IExtrudingMachining that is not a Drilling is unequal.
	''' </summary>
	Public Overloads Function Equals(other As IExtrudingMachining) As Boolean Implements IEquatable(Of IExtrudingMachining).Equals
		Dim drill = TryCast(other, Drilling)
		If drill Is Nothing Then Return False
		Return Equals(drill)
	End Function

	''' <summary>
	''' For example, radius 4, depth 10 and the default orientation give "r = 4, d = 10, orientD = 0
	''' 0 -1".
	''' </summary>
	Public Overrides Function ToString() As String
		Return String.Format("r = {0}, d = {1}, orientD = {2}", Radius, Depth, DepthOrientation)
	End Function

    ''' <summary>
    ''' The default orientation matches the DefaultValue, so it is omitted on write and assumed when
    ''' absent on read.
    ''' </summary>
    Public Sub New()
        DepthOrientation = "0 0 -1"
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute("radius")>
	Public Property Radius As Double

	<System.Xml.Serialization.XmlAttributeAttribute("depth")>
	Public Property Depth As Double

	<System.Xml.Serialization.XmlAttributeAttribute("depthOrientation")>
	<DefaultValue("0 0 -1")>
	Public Property DepthOrientation As String

End Class
End Namespace

Namespace Schema
<Serializable,
 System.Xml.Serialization.XmlIncludeAttribute(GetType(GrooveTemplate)),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 DesignerCategory("code"),
 System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.evvovo.com/bxf2"),
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class Groove
	Inherits Machining

	''' <summary>
	''' Converts both Coords to their string form and defers to the protected constructor.
	''' </summary>
	Public Sub New(r As Double, d As Double, l As Double, orientD As Coords, orientW As Coords)
		Me.New(r, d, l, orientD.ToString(), orientW.ToString())
	End Sub

	''' <summary>
	''' Does not chain to the parameterless constructor, so the Length and DepthOrientation defaults
	''' are not applied; all five values come from the arguments.
	''' </summary>
	Protected Sub New(r As Double, d As Double, l As Double, orientD As String, orientW As String)
		Me.Radius = r
		Me.Depth = d
		Me.Length = l
		Me.DepthOrientation = orientD
		Me.LengthOrientation = orientW
	End Sub

	Public Overrides ReadOnly Property DisplayTypeName As String
		Get
			Return My.Resources.BxfTypeGroove
		End Get
	End Property

	Public Function GetCutOrientation() As Coords
		Return Coords.Parse(DepthOrientation)
	End Function

	Public Function GetLengthOrientation() As Coords
		Return Coords.Parse(LengthOrientation)
	End Function

	''' <summary>
	''' GrooveUtils computes a pair of base points from both orientations, Length and Radius.
	''' CreateGroove builds the groove from those points toward the cut orientation to Depth. The
	''' two points are COM objects and are released afterwards.
	''' </summary>
	Public Overrides Sub ApplyTo(ctx As ImportContext, target As IMachinable, part As SolidPart, edge As BxfEdge?, transform As IMathTransform)
		Dim basePoints = GrooveUtils.CalculateBasePoints(ctx, transform, GetLengthOrientation(), GetCutOrientation(), Length, Radius)
		GrooveUtils.CreateGroove(ctx, part, transform, basePoints, GetCutOrientation(), Depth)
		Marshal.ReleaseComObject(basePoints.Item1)
		Marshal.ReleaseComObject(basePoints.Item2)
	End Sub

    ''' <summary>
    ''' Defaults match the DefaultValue attributes: unlimited length and cutting toward negative Z.
    ''' </summary>
    Public Sub New()
        Length = Double.PositiveInfinity
        DepthOrientation = "0 0 -1"
    End Sub

    <System.Xml.Serialization.XmlAttributeAttribute("radius")>
	Public Property Radius As Double

	<System.Xml.Serialization.XmlAttributeAttribute("depth")>
	Public Property Depth As Double

	<System.Xml.Serialization.XmlAttributeAttribute("length")>
	<DefaultValue(Double.PositiveInfinity)>
	Public Property Length As Double

	<System.Xml.Serialization.XmlAttributeAttribute("depthOrientation")>
	<DefaultValue("0 0 -1")>
	Public Property DepthOrientation As String

	<System.Xml.Serialization.XmlAttributeAttribute("lengthOrientation")>
	Public Property LengthOrientation As String
End Class
End Namespace
