Imports SolidWorks.Interop.sldworks

Namespace Util
''' <summary>
''' Walks the views of the drawing's active sheet, in the order GetNextView returns them.
''' </summary>
Public Class SolidViewEnumerator : Implements IEnumerator(Of View)

    Private _includeSheet As Boolean
    Private _document As SolidDrawing
    Private _currentView As View

    ''' <summary>
    ''' Gets the Drawing whose views are enumerated.
    ''' </summary>
    Public ReadOnly Property Document() As SolidDrawing
        Get
            Return Me._document
        End Get
    End Property

    ''' <summary>
    ''' Iterates through the views of the active Sheet in the specified Drawing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(document As SolidDrawing)
        Me.New(document, True)
    End Sub

    ''' <summary>
    ''' Iterates through the views of the active Sheet in the specified Drawing.
    ''' </summary>
    ''' <param name="document">The Drawing whose Sheet views to iterate through.</param>
    ''' <param name="includeSheet">Whether to include the sheet view itself.</param>
    Public Sub New(document As SolidDrawing, includeSheet As Boolean)
        Me._document = document
        Me._includeSheet = includeSheet
    End Sub

    Public ReadOnly Property Current() As View Implements IEnumerator(Of View).Current
        Get
            Return Me._currentView
        End Get
    End Property

    Private ReadOnly Property Current2() As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' Nothing means either not started or past the last view. Both cases restart from the
        ' first view.
        If Me._currentView IsNot Nothing Then
            Dim previousView As View = Me._currentView
            ' The next view is fetched before the previous one is released. Reversing these steps
            ' would call GetNextView on a released object.
            Me._currentView = Me._currentView.GetNextView()
            Runtime.InteropServices.Marshal.ReleaseComObject(previousView)

            Return (Me._currentView IsNot Nothing)
        End If

        ' GetFirstView returns the sheet view first, which is why it can be skipped below.
        Me._currentView = Me._document.Drawing.GetFirstView()

        If Not Me._includeSheet Then ' Skip over sheet view.
            ' The recursion runs the branch above once, moving from the sheet view to the first
            ' real view.
            Return Me.MoveNext()
        Else
            Return True
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        If Me._currentView IsNot Nothing Then
            Runtime.InteropServices.Marshal.ReleaseComObject(Me._currentView)
            ' Cleared so that the next MoveNext starts again from GetFirstView.
            Me._currentView = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                If Me._currentView IsNot Nothing Then
                    Runtime.InteropServices.Marshal.ReleaseComObject(Me._currentView)
                    Me._currentView = Nothing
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
