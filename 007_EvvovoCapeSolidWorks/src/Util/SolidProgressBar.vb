' Drives the SolidWorks user progress bar. The constructor obtains a UserProgressBar from the
' application and starts it with the given range and title. The SetStatus overloads update the
' position and title, and Close or Dispose end the bar. Each SolidWorks call that reports failure
' is turned into a SolidWorksException instead of a return value.
Imports SolidWorks.Interop.sldworks

Namespace Util
Public Class SolidProgressBar : Implements IDisposable

    Private _progressBar As UserProgressBar
    Private _minValue As Integer
    Public ReadOnly Property MinValue() As Integer
        Get
            Return Me._minValue
        End Get
    End Property

    Private _maxValue As Integer
    Public ReadOnly Property MaxValue() As Integer
        Get
            Return Me._maxValue
        End Get
    End Property

    Public Sub New(solidWorksApp As SldWorks, title As String, minValue As Integer, maxValue As Integer)
        If solidWorksApp Is Nothing Then
            Throw New ArgumentNullException("solidWorksApp")
        ElseIf title Is Nothing Then
            Throw New ArgumentNullException("title")
        ElseIf maxValue <= minValue Then
            Throw New ArgumentException("maxValue <= minValue.")
        End If

        Me._minValue = minValue
        Me._maxValue = maxValue


        ' GetUserProgressBar fills the field through its ByRef argument, which Start then needs.
        If solidWorksApp.GetUserProgressBar(Me._progressBar) = False Then
            Throw New SolidWorksException("Failed to create UserProgressBar.")
        End If

        If Me._progressBar.Start(minValue, maxValue, title) = False Then
            Throw New SolidWorksException("Failed to show UserProgressBar.")
        End If
    End Sub

    Public Sub New(solidWorksApp As SolidApplication, title As String, minValue As Integer, maxValue As Integer)
        ' Passes the SldWorks object held by the SolidApplication to the main constructor.
        MyClass.New(solidWorksApp.SldWorks, title, minValue, maxValue)
    End Sub

    Public Sub Close()
        If Me._progressBar.End() = False Then
            Throw New SolidWorksException("Failed to close UserProgressBar.")
        End If
    End Sub

    Public Sub SetStatus(title As String)
        If title Is Nothing Then
            Throw New ArgumentNullException("title")
        End If

        If Me._progressBar.UpdateTitle(title) = False Then
            Throw New SolidWorksException("Failed to set UserProgressBar title.")
        End If
    End Sub

    Public Sub SetStatus(position As Integer, title As String)
        ' The position is set before the title, so if the position update throws, the title is
        ' left unchanged.
        Me.SetStatus(position)
        Me.SetStatus(title)
    End Sub

    Public Sub SetStatus(position As Integer)
        Dim errorCode As Integer = Me._progressBar.UpdateProgress(position)

        ' Only a return value of 1 counts as success; any other code is included in the exception
        ' message.
        If errorCode <> 1 Then
            Throw New SolidWorksException("Failed to set UserProgressBar progress. Error = " & errorCode)
        End If
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If Me._progressBar IsNot Nothing Then
                ' The bar is ended before its COM reference is fully released; if End fails, Close
                ' throws and the release and nulling are skipped.
                Me.Close()
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(Me._progressBar)
                Me._progressBar = Nothing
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
