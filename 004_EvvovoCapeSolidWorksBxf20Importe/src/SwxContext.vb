' Holds the SolidWorks application wrapper, plus math objects created once from its math utility:
' a point at the origin and a vector along positive Z. It also owns a document manager created
' together with the context. Dispose disposes the document manager. On the explicit path it also
' fully releases the three COM math objects, so Math, ZeroPoint and OrientZ must not be used after
' disposal.
Imports SW = SolidWorks.Interop.sldworks

Public Class SwxContext
    Implements IDisposable

    Private ReadOnly _swApp As SolidApplication
    Private ReadOnly _mathUtil As SW.MathUtility
    Private ReadOnly _zeroPoint As SW.MathPoint
    Private ReadOnly _orientZ As SW.MathVector
    Private ReadOnly _documentManager As New Cape.SolidWorks.DocumentManager.SolidDocumentManager

    Public Sub New(swApp As SolidApplication)
        ' Rejects a null application before the constructor calls into it for the math utility.
        If swApp Is Nothing Then Throw New ArgumentNullException(NameOf(swApp))

        _swApp = swApp
        _mathUtil = _swApp.SldWorks.GetMathUtility()
        _zeroPoint = _mathUtil.CreatePoint({0.0, 0.0, 0.0})
        ' The vector has length 0.1 along positive Z, not unit length. Callers that need a unit
        ' vector must normalize it.
        _orientZ = _mathUtil.CreateVector({0, 0, 0.1})
    End Sub

    Public ReadOnly Property SWApp As SolidApplication
        Get
            Return _swApp
        End Get
    End Property


    Public ReadOnly Property Math As SW.MathUtility
        Get
            Return _mathUtil
        End Get
    End Property

    Public ReadOnly Property ZeroPoint As SW.MathPoint
        Get
            Return _zeroPoint
        End Get
    End Property

    Public ReadOnly Property OrientZ As SW.MathVector
        Get
            Return _orientZ
        End Get
    End Property

    Public ReadOnly Property DocMgr As Cape.SolidWorks.DocumentManager.SolidDocumentManager
        Get
            Return _documentManager
        End Get
    End Property

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
            ' The document manager is disposed even when disposing is False, unlike the COM
            ' objects below.
            _documentManager.Dispose()

            If disposing Then
                ' One null check covers all three releases because the constructor creates the
                ' point and vector from the math utility. FinalReleaseComObject drops all
                ' runtime-callable references at once, so any other holder of these objects loses
                ' them as well.
                If _mathUtil IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_mathUtil)
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_zeroPoint)
                    System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_orientZ)
                End If
            End If
            _disposedValue = True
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
