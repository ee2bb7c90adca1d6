' Base class that gives every listener callback an empty overridable body, so subclasses override
' only the events they care about. Dispose follows the standard pattern: the public Dispose calls
' Dispose(True) and suppresses finalization. Subclasses release their resources by overriding
' Dispose(disposing) and calling the base.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Listener

    Public MustInherit Class ImportListener
        Implements IImportListener

        Public Overridable Sub OnBeginImport(ctx As ImportContext, imported As IDescribable) Implements IImportListener.OnBeginImport
        End Sub

        Public Overridable Sub OnFinished(ctx As ImportContext) Implements IImportListener.OnFinished
        End Sub

        Public Overridable Sub OnEndImport(ctx As ImportContext, imported As IDescribable, success As Boolean, cause As Exception) Implements IImportListener.OnEndImport
        End Sub

        Public Overridable Sub OnLog(level As MessageLevel, message As String, cause As Exception) Implements IImportListener.OnLog
        End Sub

        Public Overridable Sub OnStart(ctx As ImportContext) Implements IImportListener.OnStart
        End Sub

        Public Overridable Sub OnImportCanceled(ctx As ImportContext) Implements IImportListener.OnImportCanceled
        End Sub

        ''' <summary>
        ''' Override point for cleanup; disposing is True when called from the public Dispose.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
    End Class

End Namespace
