' Shows the progress and log of an import run. Its public methods may be called from a worker
' thread. Each one re-invokes itself on the UI thread through Invoke, then updates the log, status
' label or buttons there. The abort button asks the shared ImportContext to cancel.
' EnableCloseButton swaps the progress panel and abort button for the close button once the run is
' over.
Imports Evvovo.Cape.Forms.Util
Imports Evvovo.Cape.SolidWorks.Bxf20.Importer.Util

Namespace Forms
    Friend Class StatusForm

        Private _ctx As ImportContext

        Public Sub New(ctx As ImportContext)
            InitializeComponent()
            _ctx = ctx
        End Sub

        ''' <summary>
        ''' Unlisted levels fall back to black, the same colour as Info.
        ''' </summary>
        Private Shared Function GetMessageColor(level As MessageLevel) As System.Drawing.Color
            Select Case level
                Case MessageLevel.Info
                    Return System.Drawing.Color.Black
                Case MessageLevel.Debug
                    Return System.Drawing.Color.DarkGray
                Case MessageLevel.Warning
                    Return System.Drawing.Color.DarkGoldenrod
                Case MessageLevel.Error
                    Return System.Drawing.Color.Red
                Case Else
                    Return System.Drawing.Color.Black
            End Select
        End Function

        Public Sub AddLogMessage(text As String, level As MessageLevel)
            AddLogMessage(text, level, Nothing)
        End Sub

        ''' <summary>
        ''' Invoke is synchronous, so a worker thread waits here until the entry has been appended
        ''' on the UI thread.
        ''' </summary>
        Public Sub AddLogMessage(text As String, level As MessageLevel, cause As Exception)
            If InvokeRequired Then
                Dim d As Action(Of String, MessageLevel, Exception) = AddressOf AddLogMessage
                Invoke(d, text, level, cause)
            Else
                ' A line break is added only before the second and later entries, so the log never
                ' starts with a blank line.
                If LogRichTextBox.TextLength > 0 Then
                    LogRichTextBox.AppendText(Environment.NewLine)
                End If

                RichTextBoxUtils.AppendText(LogRichTextBox, GetMessageText(text, cause), GetMessageColor(level))
                ' Keeps the newest entry in view.
                LogRichTextBox.ScrollToCaret()
            End If
        End Sub

        ''' <summary>
        ''' For example, text "Read failed" with a cause whose message is "Access denied" gives
        ''' "Read failed: Access denied".
        ''' </summary>
        Private Shared Function GetMessageText(text As String, cause As Exception) As String
            If cause Is Nothing Then
                Return text
            Else
                Return text & ": " & cause.Message
            End If
        End Function

        Public Sub CloseDialog()
            If InvokeRequired Then
                Dim d As Action = AddressOf CloseDialog
                Invoke(d)
            Else
                Close()
            End If
        End Sub

        Public Sub EnableCloseButton()
            If InvokeRequired Then
                Dim d As Action = AddressOf EnableCloseButton
                Invoke(d)
            Else
                ProgressPanel.Visible = False
                AbortImportButton.Visible = False
                FormCloseButton.Visible = True
            End If
        End Sub

        Public Sub SetStatusText(text As String)
            If InvokeRequired Then
                Dim d As Action(Of String) = AddressOf SetStatusText
                Invoke(d, text)
            Else
                ImportStatusLabel.Text = text
            End If
        End Sub

        Private Sub AbortImportButton_Click(sender As Object, e As EventArgs) Handles AbortImportButton.Click
            ' This only requests cancellation. Disabling and relabelling the button stops repeated
            ' requests while the import winds down.
            _ctx.Cancel()
            AbortImportButton.Enabled = False
            AbortImportButton.Text = My.Resources.Aborting
        End Sub

        Private Sub FormCloseButton_Click(sender As Object, e As EventArgs) Handles FormCloseButton.Click
            Me.Close()
        End Sub

        Private Sub LogRichTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles LogRichTextBox.KeyDown
            ' Modifiers must equal Control exactly, so Ctrl+Shift+A does not select all.
            If e.Modifiers = Keys.Control AndAlso e.KeyCode = Keys.A Then
                LogRichTextBox.SelectAll()
            End If
        End Sub
    End Class
End Namespace
