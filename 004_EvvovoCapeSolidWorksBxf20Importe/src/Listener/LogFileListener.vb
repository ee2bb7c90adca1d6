' Writes each log message as a "[Level] message" line to a text file in the import's target
' directory, named after the import title. OnStart creates or truncates the file, OnLog writes to
' it, and OnFinished closes it. OnLog depends on the writer that OnStart has opened.
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Globalization
Imports System.IO

Namespace Listener

    ''' <summary>
    ''' Log-Datei schreiben.
    ''' </summary>
    ''' <remarks>
    ''' Diese Listener-Implementierung schreibt alle Log-Ausgaben in eine Textdatei.
    ''' </remarks>
    Public Class LogFileListener
        Inherits ImportListener

        Private _writer As StreamWriter
        Private _disposedValue As Boolean

        ''' <summary>
        ''' Datei vorbereiten und öffnen.
        ''' </summary>
        Public Overrides Sub OnStart(ctx As ImportContext)
            ' A repeated OnStart releases the previous writer first, so the old file handle is not
            ' left open.
            If Me._writer IsNot Nothing Then
                Me._writer.Dispose()
            End If

            ' False means an existing log file is overwritten, not appended to.
            Me._writer = New StreamWriter(GetLogPath(ctx), False)

            MyBase.OnStart(ctx)
        End Sub

        Public Overrides Sub OnFinished(ctx As ImportContext)
            MyBase.OnFinished(ctx)
            If Me._writer IsNot Nothing Then
                ' Close releases the file at the end of the run. A later Dispose call on the
                ' closed writer has no further effect.
                Me._writer.Close()
            End If
        End Sub

        ''' <summary>
        ''' Pfad zur Log-Datei ermitteln.
        ''' </summary>
        Public Shared Function GetLogPath(context As ImportContext) As String
            ' Example: title "Kitchen" with target "C:\out" gives "C:\out\Kitchen.log". An empty
            ' or missing title gives "C:\out\bxf.log".
            Dim logFileName As String = context.Title
            If String.IsNullOrEmpty(logFileName) Then
                logFileName = "bxf"
            End If

            Return Path.Combine(context.TargetDirectory, logFileName & ".log")
        End Function

        Public Overrides Sub OnLog(level As MessageLevel, message As String, cause As Exception)
            ' The level is written by its enum name using the invariant culture. The cause is not
            ' written.
            Me._writer.WriteLine(String.Format(CultureInfo.InvariantCulture, "[{0}] {1}", level, message))
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me._disposedValue Then
                If disposing Then
                    If Me._writer IsNot Nothing Then
                        Me._writer.Dispose()
                    End If
                End If

                Me._disposedValue = True
            End If

            ' The base call lets ImportListener finish its own disposal after the writer is
            ' released.
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace
