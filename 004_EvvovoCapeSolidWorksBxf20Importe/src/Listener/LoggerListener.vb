' Passes import events to a log4net logger. Start, finish and per-component events are written as
' debug entries only when debug output is enabled. Log messages go out at the level mapped from
' MessageLevel. A cancellation is always written as a warning.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Components
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util


Namespace Listener
    Public Class LoggerListener
        Inherits ImportListener

        ''' <summary>
        ''' One shared logger for all instances, named after this class.
        ''' </summary>
        Private Shared ReadOnly _log As log4net.ILog = Global.Evvovo.Cape.Util.CapeLog.GetLogger(GetType(LoggerListener))

        Public Overrides Sub OnStart(ctx As ImportContext)
            ' Checking IsDebugEnabled first avoids building the formatted text when debug output
            ' is off.
            If _log.IsDebugEnabled Then _log.DebugFormat("Starting import of {0} into '{1}'.", ctx.Title, ctx.TargetDirectory)
        End Sub


        Public Overrides Sub OnFinished(ctx As ImportContext)
            If _log.IsDebugEnabled Then _log.DebugFormat("Import of {0} finished.", ctx.Title)
        End Sub


        Public Overrides Sub OnBeginImport(ctx As ImportContext, imported As IDescribable)
            If _log.IsDebugEnabled Then _log.DebugFormat("Begin import of '{0}' (#{1}).", imported.DisplayId, imported.DisplayName)
        End Sub

        Public Overrides Sub OnEndImport(ctx As ImportContext, imported As IDescribable, success As Boolean, cause As Exception)
            ' The cause, if any, is passed to the logger together with the message, so a failure's
            ' exception is recorded with it.
            If _log.IsDebugEnabled Then _log.Debug($"Finished import of '{imported.DisplayId}' (#{imported.DisplayName}). Success = {success}", cause)
        End Sub

        Public Overrides Sub OnLog(level As MessageLevel, message As String, cause As Exception)
            ' ImportUtils.GetLogLevel maps the importer's MessageLevel to a logger level, and
            ' CapeLog.LogByLevel writes the message and cause at that level.
            Global.Evvovo.Cape.Util.CapeLog.LogByLevel(_log, message, ImportUtils.GetLogLevel(level), cause)
        End Sub

        Public Overrides Sub OnImportCanceled(ctx As ImportContext)
            _log.WarnFormat("Import of {0} into '{1}' cancelled.", ctx.Title, ctx.TargetDirectory)
        End Sub
    End Class
End Namespace
