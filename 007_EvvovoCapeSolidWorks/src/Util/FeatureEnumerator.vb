' Walks a document's feature tree as an IEnumerator of Feature, starting at FirstFeature and then
' following each feature's GetNextFeature link. On each step the feature just passed is released
' as a COM object, unless the caller called SpareCurrent beforehand to keep it. Reset and Dispose
' release the current feature under the same rule. After Reset, the next MoveNext fetches
' FirstFeature again.
Imports SolidWorks.Interop.sldworks

Namespace Util
Public Class FeatureEnumerator : Implements IEnumerator(Of Feature)

    Private _document As SolidDocument
    ''' <summary>
    ''' True until the first MoveNext; after that, steps follow links from the current feature
    ''' instead of reading FirstFeature.
    ''' </summary>
    Private _initialState As Boolean = True
    Private _currentFeature As Feature
    ''' <summary>
    ''' Set by SpareCurrent and cleared after every step, so it spares only the feature that was
    ''' current when SpareCurrent was called.
    ''' </summary>
    Private _spareCurrentFeature As Boolean

    Public Sub New(document As SolidDocument)
        Me._document = document
    End Sub

    Public Sub SpareCurrent()
        Me._spareCurrentFeature = True
    End Sub

    Public ReadOnly Property Current() As Feature Implements IEnumerator(Of Feature).Current
        Get
            Return Me._currentFeature
        End Get
    End Property

    Private ReadOnly Property Current2() As Object Implements IEnumerator.Current
        Get
            Return Me._currentFeature
        End Get
    End Property

    Public Overridable Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' The first call reports True whatever FirstFeature returns; a later call with no current
        ' feature falls through and returns False.
        If Me._initialState Then
            Me._currentFeature = Me._document.Model.FirstFeature()
            Me._initialState = False

            Return True
        ElseIf Me._currentFeature IsNot Nothing Then
            ' The next link is read before the current feature is released, since it cannot be
            ' read from a released object.
            Dim nextFeature As Feature = Me._currentFeature.GetNextFeature()

            If Not Me._spareCurrentFeature Then
                Runtime.InteropServices.Marshal.ReleaseComObject(Me._currentFeature)
            End If

            Me._currentFeature = nextFeature
            Me._spareCurrentFeature = False

            Return (Me._currentFeature IsNot Nothing)
        End If

        Return False
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        If Me._currentFeature IsNot Nothing AndAlso Not Me._spareCurrentFeature Then
            Runtime.InteropServices.Marshal.ReleaseComObject(Me._currentFeature)
        End If

        Me._currentFeature = Nothing
        Me._spareCurrentFeature = False
        Me._initialState = True
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                If Me._currentFeature IsNot Nothing AndAlso Not Me._spareCurrentFeature Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Me._currentFeature)
                    Me._currentFeature = Nothing
                End If
            End If

            Me._disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
End Namespace
