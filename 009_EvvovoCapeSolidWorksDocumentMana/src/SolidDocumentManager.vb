Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.swdocumentmgr

''' <summary>
''' The SolidWorks Document Manager of this process: reads and writes SolidWorks files without
''' SolidWorks. Dispose releases it.
''' </summary>
Public Class SolidDocumentManager
    Implements IDisposable

    Private _application As ISwDMApplication

    Public Sub New()
        _application = DocMgrFactory.Create()
    End Sub

    Public ReadOnly Property Application As ISwDMApplication
        Get
            Return _application
        End Get
    End Property

    ''' <summary>
    ''' Opens the part, assembly or drawing at <paramref name="path"/>.
    ''' </summary>
    ''' <exception cref="SolidWorkDocMgrOpenException">The Document Manager could not open it.</exception>
    Public Function OpenDocument(path As String, [readOnly] As Boolean) As SolidDocMgrDocument
        If String.IsNullOrEmpty(path) Then Throw New ArgumentNullException(NameOf(path))
        Dim openError As SwDmDocumentOpenError
        Dim document As ISwDMDocument18 = DirectCast(_application.GetDocument(path, SwDmDocumentType.swDmDocumentUnknown, [readOnly], openError), ISwDMDocument18)
        If document Is Nothing Then
            Throw New SolidWorkDocMgrOpenException(path, openError)
        End If
        Return New SolidDocMgrDocument(Me, document)
    End Function

    Protected Overridable Sub Dispose(disposing As Boolean)
        If _application IsNot Nothing Then
            Marshal.ReleaseComObject(_application)
            _application = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
