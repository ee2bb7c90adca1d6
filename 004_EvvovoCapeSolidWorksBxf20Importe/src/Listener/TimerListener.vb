' Measures wall-clock time from OnStart to OnFinished and reports it as an info message through
' the import's message channel.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Globalization

Namespace Listener
    Public Class TimerListener
        Inherits ImportListener

        Private _startTime As DateTime

        Public Overrides Sub OnStart(ctx As ImportContext)
            Me._startTime = DateTime.Now
        End Sub

        Public Overrides Sub OnFinished(ctx As ImportContext)
            ' The local time difference is formatted into a resource text using the UI culture.
            Dim runTime As TimeSpan = DateTime.Now.Subtract(Me._startTime)
            ImportUtils.AddMessage(ctx.BxfContext, MessageLevel.Info, String.Format(CultureInfo.CurrentUICulture, My.Resources.ImportTook, runTime))
        End Sub

    End Class

End Namespace
