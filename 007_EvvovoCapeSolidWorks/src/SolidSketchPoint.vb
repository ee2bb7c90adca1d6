''' <summary>
''' Wraps a SolidWorks sketch point as a SolidPoint whose coordinates stay tied to the sketch. Reads
''' come straight from the sketch point, writes go to both the base point and the sketch point, and
''' Dispose releases the COM reference and clears the field.
''' </summary>
Public Class SolidSketchPoint
    Inherits SolidPoint
    Implements IDisposable

    Public ReadOnly Property SketchPoint As Global.SolidWorks.Interop.sldworks.SketchPoint

    Public Sub New(sketchPoint As Global.SolidWorks.Interop.sldworks.SketchPoint)
        If sketchPoint Is Nothing Then
            Throw New ArgumentNullException("sketchPoint")
        End If
        ' VB names are case-insensitive, so this assigns the backing field of the read-only
        ' SketchPoint property, which the coordinate properties and Dispose use.
        _sketchPoint = sketchPoint

        ' Passes the sketch point's current coordinates to the base setters so that the base
        ' values match the sketch at construction.
        SetX(_sketchPoint.X)
        SetY(_sketchPoint.Y)
        SetZ(_sketchPoint.Z)
    End Sub

    Public Overrides Property X As Double
        Get
            Return _sketchPoint.X
        End Get
        Set(ByVal value As Double)
            ' The value is stored in the base and also pushed to the sketch point, keeping both in
            ' step, while the getter ignores the base and reads the sketch point.
            MyBase.X = value
            _sketchPoint.X = value
        End Set
    End Property

    Public Overrides Property Y As Double
        Get
            Return _sketchPoint.Y
        End Get
        Set(ByVal value As Double)
            MyBase.Y = value
            _sketchPoint.Y = value
        End Set
    End Property

    Public Overrides Property Z As Double
        Get
            Return _sketchPoint.Z
        End Get
        Set(ByVal value As Double)
            MyBase.Z = value
            _sketchPoint.Z = value
        End Set
    End Property

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The flag turns a repeated Dispose into a no-op, so ReleaseComObject runs at most once.
        If Not Me._disposedValue Then
            If Not _sketchPoint Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_sketchPoint)
                _sketchPoint = Nothing
            End If
            Me._disposedValue = True
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
