' Callbacks for an import run: start and finish per context, begin and end per imported item (with
' a success flag and exception), leveled log messages, and cancellation. ImportContext.Cancel is
' what raises OnImportCanceled.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Namespace Listener
Public Interface IImportListener
    Inherits IDisposable

    Sub OnStart(ctx As ImportContext)
    Sub OnFinished(ctx As ImportContext)

    Sub OnBeginImport(ctx As ImportContext, imported As Components.IDescribable)
    Sub OnEndImport(ctx As ImportContext, imported As Components.IDescribable, success As Boolean, cause As Exception)

    Sub OnLog(level As MessageLevel, message As String, cause As Exception)
    Sub OnImportCanceled(ctx As ImportContext)
End Interface
End Namespace
