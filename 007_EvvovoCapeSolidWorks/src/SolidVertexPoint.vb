''' <summary>
''' Wraps a SolidWorks vertex as a read-only SolidPoint. Each coordinate read asks the vertex for
''' its point again, and every setter throws NotSupportedException. The constructor seeds the base
''' point from a single read, and Dispose releases the COM vertex once.
''' </summary>
Public Class SolidVertexPoint
    Inherits SolidPoint
    Implements IDisposable

    Public ReadOnly Property Vertex As Global.SolidWorks.Interop.sldworks.Vertex

    Private ReadOnly Property Coordinates As Double()
        Get
            ' GetPoint is called again on every access, so each getter reflects the vertex's
            ' position at that moment. The array is indexed 0, 1 and 2 for X, Y and Z.
            Return _vertex.GetPoint
        End Get
    End Property

    Public Sub New(vertex As Global.SolidWorks.Interop.sldworks.Vertex)
        If vertex Is Nothing Then
            Throw New ArgumentNullException("vertex")
        End If
        ' Because VB names are case-insensitive, this sets the backing field of the read-only
        ' Vertex property, which Coordinates and Dispose read.
        _vertex = vertex

        ' A single GetPoint call supplies all three values, rather than three separate queries.
        Dim coords = Me.Coordinates

        SetX(coords(0))
        SetY(coords(1))
        SetZ(coords(2))
    End Sub

    Public Overrides Property X As Double
        Get
            Return Me.Coordinates(0)
        End Get
        Set(ByVal value As Double)
            ' Writes are rejected on all three axes, so code that assigns coordinates to a
            ' SolidPoint fails when the point is a vertex.
            Throw New NotSupportedException(My.Resources.VertexSetDimensionNotSupported)
        End Set
    End Property

    Public Overrides Property Y As Double
        Get
            Return Me.Coordinates(1)
        End Get
        Set(ByVal value As Double)
            Throw New NotSupportedException(My.Resources.VertexSetDimensionNotSupported)
        End Set
    End Property

    Public Overrides Property Z As Double
        Get
            Return Me.Coordinates(2)
        End Get
        Set(ByVal value As Double)
            Throw New NotSupportedException(My.Resources.VertexSetDimensionNotSupported)
        End Set
    End Property

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' This guard makes repeated Dispose calls do nothing, so the vertex is released at most
        ' once.
        If Not Me._disposedValue Then
            If Not _vertex Is Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(_vertex)
                _vertex = Nothing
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
