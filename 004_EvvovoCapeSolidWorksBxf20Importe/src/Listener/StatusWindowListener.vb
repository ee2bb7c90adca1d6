' Shows a status window on its own thread during an import and feeds it progress and log messages.
' OnStart starts that thread and blocks until the form's Shown event fires, so later callbacks
' find _dialog set. The listener tracks the most severe message level seen, so OnFinished can add
' a summary line before enabling the close button. The dialog thread creates the form and disposes
' it when its show call ends.
Imports Evvovo.Cape.Forms.Interop
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Forms
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms

Namespace Listener
    Public Class StatusWindowListener
        Inherits ImportListener

        Private _dialog As StatusForm
        ''' <summary>
        ''' A Thread can be started only once, so OnStart can run only once per listener instance.
        ''' </summary>
        Private _dialogThread As New Thread(AddressOf ShowDialog)
        ''' <summary>
        ''' Starts unset. DialogShownHandler sets it, which releases the wait in OnStart.
        ''' </summary>
        Private _formDisplayedHandle As New ManualResetEvent(False)

        ''' <summary>
        ''' Starts at Info, so only warnings or errors raise it and trigger a summary line.
        ''' </summary>
        Private _maxMessageLevel As MessageLevel = MessageLevel.Info

        Private Sub ShowDialog(ctxO As Object)
            ' The context arrives as Object because the thread is started with a parameter.
            Dim ctx As ImportContext = DirectCast(ctxO, ImportContext)
            Try
                Me._dialog = New StatusForm(ctx)
                AddHandler Me._dialog.Shown, AddressOf DialogShownHandler
                ' When the parent window is the SolidWorks application object, the form is shown
                ' as its child window. Otherwise the form is parented to the given window and runs
                ' its own message loop on this thread until it closes.
                If ctx.BxfContext.ParentWindow Is ctx.BxfContext.SWApp Then
                    ctx.BxfContext.SWApp.ShowChildForm(Me._dialog)
                Else
                    WindowUtils.SetParent(ctx.BxfContext.ParentWindow, Me._dialog)
                    Application.Run(Me._dialog)
                End If
            Finally
                ' Runs when the show call returns or throws. The form is then disposed and the
                ' field cleared, which OnFinished checks.
                Me._dialog.Dispose()
                Me._dialog = Nothing
            End Try

        End Sub

        Private Sub DialogShownHandler(sender As Object, e As EventArgs)
            ' Unhooking the handler makes the event signal only once, even if the form is shown
            ' again.
            RemoveHandler Me._dialog.Shown, AddressOf DialogShownHandler
            Me._formDisplayedHandle.Set()
        End Sub

        Public Overrides Sub OnStart(ctx As ImportContext)
            Me._dialogThread.Start(ctx)
            Me._formDisplayedHandle.WaitOne()

            MyBase.OnStart(ctx)
        End Sub

        Public Overrides Sub OnFinished(ctx As ImportContext)
            MyBase.OnFinished(ctx)
            ' A cancelled import gets no summary line, because OnImportCanceled has already logged
            ' the cancellation.
            If Not ctx.IsCanceled Then
                AddMessageForLevel()
            End If

            ' _dialog is Nothing once the dialog thread has ended and cleared it.
            If Me._dialog IsNot Nothing Then
                Me._dialog.EnableCloseButton()
            End If
        End Sub

        Public Overrides Sub OnBeginImport(ctx As ImportContext, imported As Components.IDescribable)
            Me._dialog.SetStatusText(String.Format(CultureInfo.CurrentUICulture, My.Resources.ImportingComponent, imported.DisplayName))
        End Sub

        Public Overrides Sub OnEndImport(ctx As ImportContext, imported As Components.IDescribable, success As Boolean, cause As Exception)
            If success Then
                Me._dialog.AddLogMessage(String.Format(CultureInfo.CurrentUICulture, My.Resources.ComponentImported, imported.DisplayTypeName, imported.DisplayName, imported.DisplayId), MessageLevel.Info, cause)
            Else
                ' A failed component raises the tracked level to Error, so the summary reports
                ' errors.
                Me._maxMessageLevel = MessageLevel.Error
                Me._dialog.AddLogMessage(String.Format(CultureInfo.CurrentUICulture, My.Resources.ComponentImportFailed, imported.DisplayTypeName, imported.DisplayName, imported.DisplayId), MessageLevel.Error, cause)
            End If
        End Sub

        Public Overrides Sub OnLog(level As MessageLevel, message As String, cause As Exception)
            Me._dialog.AddLogMessage(message, level, cause)
            ' Relies on MessageLevel values rising with severity. For example, after Info a
            ' Warning raises the tracked level, and a later Info leaves it at Warning.
            If level > Me._maxMessageLevel Then
                Me._maxMessageLevel = level
            End If
        End Sub

        Public Overrides Sub OnImportCanceled(ctx As ImportContext)
            Me._dialog.AddLogMessage(My.Resources.ImportWasCancelled, MessageLevel.Warning)
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                Me._formDisplayedHandle.Dispose()
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Example: a maximum of Error adds "completed with errors", Warning adds "completed with
        ''' warnings", and Info adds nothing.
        ''' </summary>
        Private Sub AddMessageForLevel()
            If Me._maxMessageLevel >= MessageLevel.Error Then
                Me._dialog.AddLogMessage(My.Resources.ImportCompletedWithErrors, Me._maxMessageLevel)
            ElseIf Me._maxMessageLevel >= MessageLevel.Warning Then
                Me._dialog.AddLogMessage(My.Resources.ImportCompletedWithWarnings, Me._maxMessageLevel)
            End If
        End Sub
    End Class

End Namespace
