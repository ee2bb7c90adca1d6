' Carries the state of one import run: the parent BxfContext, the unit translator, the target
' directory, a title and an instance library that this object owns. Register fills the library
' from a parsed Bxf document's Library section and skips documents that have none. Cancel sets a
' flag and notifies the parent context's listener, and code doing imports checks IsCanceled.
' Disposing releases the library, so the context must outlive every import that still reads
' Library.
Imports Evvovo.Cape
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Listener
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports BxfSchema = Evvovo.Cape.SolidWorks.Bxf20.Importer.Schema

Public Class ImportContext
    Implements IDisposable

    Private _parentContext As BxfContext
    Private _unitTranslator As UnitTranslator
    Private _targetDirectory As String
    Private _title As String
    Private _library As New InstanceLibrary
    Public Property IsDebug As Boolean

    Public Sub New(parent As BxfContext, unitTranslator As UnitTranslator, targetDirectory As String, title As String)
        _parentContext = parent
        _unitTranslator = unitTranslator
        _targetDirectory = targetDirectory
        _title = title
    End Sub

#Region "Properties"
    Public ReadOnly Property BxfContext As BxfContext
        Get
            Return _parentContext
        End Get
    End Property

    Public ReadOnly Property UnitTranslator As UnitTranslator
        Get
            Return _unitTranslator
        End Get
    End Property

    Public ReadOnly Property TargetDirectory As String
        Get
            Return _targetDirectory
        End Get
    End Property

    <Obsolete("TODO")>
    Public ReadOnly Property Title As String
        Get
            Return _title
        End Get
    End Property

    Public ReadOnly Property Library As InstanceLibrary
        Get
            Return _library
        End Get
    End Property

    Public Sub Register(bxf As BxfSchema.Bxf)
        ' A Bxf without a Library leaves the library untouched. Repeated calls all pass their
        ' sections to the same library instance.
        If bxf.Library IsNot Nothing Then _library.Populate(bxf.Library)
    End Sub

    Public Sub Cancel()
        ' Locks on the context itself, so concurrent Cancel calls set the flag and notify the
        ' listener one at a time. Every call notifies the listener, even if the context is already
        ' canceled.
        SyncLock Me
            _canceled = True
            _parentContext.Listener.OnImportCanceled(Me)
        End SyncLock
    End Sub

    Private _canceled As Boolean
    Public ReadOnly Property IsCanceled As Boolean
        Get
            ' Read without the lock that Cancel takes.
            Return _canceled
        End Get
    End Property
#End Region

#Region "IDisposable Support"
    Private _disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes every Dispose call after the first do nothing.
        If Not Me._disposedValue Then
            ' Only the explicit Dispose path releases the library. With disposing False, nothing
            ' is released.
            If disposing Then
                _library.Dispose()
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
