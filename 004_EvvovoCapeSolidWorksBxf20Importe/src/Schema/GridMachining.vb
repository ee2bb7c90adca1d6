' Expands exactly one child machining over a rectangular grid. The first EnumerateMachiningLinks
' call runs InitMachiningLinks, which clones the child once per grid point and appends a
' translation to that point. The result is then cached for the instance. EnumerateGridPoints
' builds each point with the CAD math API: rows step along the row orientation by RowDistance and
' columns along the column orientation by ColumnDistance. It releases every COM vector and point
' it creates. The counts are stored as text to match the XML integer attributes and are parsed
' only when points are enumerated.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports SolidWorks.Interop.sldworks

Namespace Schema
''' <summary>
''' A machining group which executes sub machinings over an x/y grid. Sub machinings are usually holes which create a SystemHole.
''' </summary>
<Serializable(),
 System.CodeDom.Compiler.GeneratedCode("xsdplus", "7.0.0.0"),
 System.ComponentModel.DesignerCategory("code"),
 XmlType([Namespace]:="http://www.evvovo.com/bxf2"),
 XmlRoot([Namespace]:="http://www.evvovo.com/bxf2", IsNullable:=True)>
Public Class GridMachining
    Inherits MachiningGroup

    ''' <summary>
    ''' Cache of the expanded links, kept out of XML. It is filled once and never rebuilt, so later
    ''' changes to counts, distances or the child links are not reflected.
    ''' </summary>
    <XmlIgnore()>
    Private _calculatedMachinings As IList(Of MachiningLink)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private columnCountField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private columnDistanceField As Double

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private rowCountField As String

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private rowDistanceField As Double

    ''' <summary>
    ''' Rows advance along this orientation and columns along _columnOrientation. Both are shared by
    ''' every instance.
    ''' </summary>
    Private Shared ReadOnly _rowOrientation As Coordinates = Coordinates.OrientX

    Private Shared ReadOnly _columnOrientation As Coordinates = Coordinates.OrientY

    ''' <summary>
    ''' Throws InvalidOperationException unless there is exactly one child machining. Each clone
    ''' keeps the child's own transformations and gets its grid translation added last. For example,
    ''' rowCount 2 and columnCount 3 give six clones, in row-major order.
    ''' </summary>
    Private Function InitMachiningLinks(ctx As ImportContext) As IList(Of MachiningLink)
        Dim ret As List(Of MachiningLink) = New List(Of MachiningLink)()

        If Me.MachiningLinks Is Nothing OrElse Me.MachiningLinks.Count = 0 Then
            Throw New InvalidOperationException("SystemHoles require at least one child machining.")
        End If

        If Me.MachiningLinks.Count > 1 Then
            Throw New InvalidOperationException("SystemHoles must not have more than one child machining.")
        End If

        Dim ml As MachiningLink = Me.MachiningLinks(0)

        ' we have a set of grid-based pilot holes. For each pilot hole, clone the original machining, add a 
        ' translation so that it is in its correct grid coordinate, and add it
        For Each location As Coordinates In EnumerateGridPoints(ctx)
            Dim newMachining As MachiningLink = ml.Clone()
            Call newMachining.Transformations.Add(New Transformation(location))
            ret.Add(newMachining)
        Next

        Return ret
    End Function

    ''' <summary>
    ''' The context from the first call is the one used to build the cache. Later calls return the
    ''' cached list whatever ctx they pass.
    ''' </summary>
    Public Overrides Function EnumerateMachiningLinks(ctx As ImportContext) As IEnumerable(Of MachiningLink)
        If _calculatedMachinings Is Nothing Then _calculatedMachinings = InitMachiningLinks(ctx)
        Return _calculatedMachinings
    End Function

    ''' <summary>
    ''' These defaults match the DefaultValue attributes, so a grid with no attributes yields a
    ''' single point at the zero point.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Me.columnCountField = "1"
        Me.columnDistanceField = 0
        Me.rowCountField = "1"
        Me.rowDistanceField = 0
    End Sub

    ''' <summary>
    ''' Because of DefaultValue, the serializer omits this attribute when its value equals "1".
    ''' </summary>
    <XmlAttribute("columnCount", DataType:="integer"),
     System.ComponentModel.DefaultValue("1")>
    Public Property ColumnCount As String
        Get
            Return Me.columnCountField
        End Get
        Set(value As String)
            Me.columnCountField = value
        End Set
    End Property

    <XmlAttribute("columnDistance"),
     System.ComponentModel.DefaultValue(0R)>
    Public Property ColumnDistance As Double
        Get
            Return Me.columnDistanceField
        End Get
        Set(value As Double)
            Me.columnDistanceField = value
        End Set
    End Property

    <XmlAttribute("rowCount", DataType:="integer"),
     System.ComponentModel.DefaultValue("1")>
    Public Property RowCount As String
        Get
            Return Me.rowCountField
        End Get
        Set(value As String)
            Me.rowCountField = value
        End Set
    End Property

    <XmlAttribute("rowDistance"),
     System.ComponentModel.DefaultValue(0R)>
    Public Property RowDistance As Double
        Get
            Return Me.rowDistanceField
        End Get
        Set(value As Double)
            Me.rowDistanceField = value
        End Set
    End Property

    ''' <summary>
    ''' Enumerates the relative grid points.
    ''' </summary>
    Private Iterator Function EnumerateGridPoints(ctx As ImportContext) As IEnumerable(Of Coordinates)
        ' The shared orientations become COM MathVector objects. They are released only after both
        ' loops finish.
        Dim rowOrientation As MathVector = ctx.BxfContext.Math.CreateVector(New Double() {_rowOrientation.X, _rowOrientation.Y, _rowOrientation.Z})
        Dim columnOrientation As MathVector = ctx.BxfContext.Math.CreateVector(New Double() {_columnOrientation.X, _columnOrientation.Y, _columnOrientation.Z})

        ' Non-numeric text makes Integer.Parse throw. A count of zero or less skips its loop,
        ' yields no points, and leaves InitMachiningLinks returning an empty list.
        Dim rowTotal As Integer = Integer.Parse(Me.RowCount)
        Dim columnTotal As Integer = Integer.Parse(Me.ColumnCount)

        For i As Integer = 0 To rowTotal - 1
            ' Row i is offset RowDistance*i along the row orientation from the context's
            ' ZeroPoint.
            Dim rowDiff As MathVector = rowOrientation.Scale(Me.RowDistance * i)
            Dim curPosition As MathPoint = ctx.BxfContext.ZeroPoint.AddVector(rowDiff)

            For j As Integer = 0 To columnTotal - 1
                ' For example, with RowDistance 32 and ColumnDistance 50, the point at i=1, j=2
                ' lies 32 units along the row orientation and 100 along the column orientation.
                Dim columnDiff As MathVector = columnOrientation.Scale(Me.ColumnDistance * j)
                Dim finalPosition As MathPoint = curPosition.AddVector(columnDiff)
                ' Yield comes before the releases, so finalPosition and columnDiff are released
                ' only when the consumer requests the next point.
                Yield Coordinates.Create(finalPosition)
                Marshal.ReleaseComObject(finalPosition)
                Marshal.ReleaseComObject(columnDiff)
            Next

            ' Released after the inner loop, because every column point of this row is added onto
            ' curPosition.
            Marshal.ReleaseComObject(curPosition)
            Marshal.ReleaseComObject(rowDiff)
        Next

        Marshal.ReleaseComObject(columnOrientation)
        Marshal.ReleaseComObject(rowOrientation)
    End Function
End Class
End Namespace
