Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class StatusForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(StatusForm))
        Me.AbortImportButton = New System.Windows.Forms.Button()
        Me.ImportStatusLabel = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.LogRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.ButtonFlowPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.FormCloseButton = New System.Windows.Forms.Button()
        Me.ProgressPanel = New System.Windows.Forms.Panel()
        Me.MainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ButtonFlowPanel.SuspendLayout()
        Me.ProgressPanel.SuspendLayout()
        Me.MainTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'AbortImportButton
        '
        resources.ApplyResources(Me.AbortImportButton, "AbortImportButton")
        Me.AbortImportButton.Name = "AbortImportButton"
        Me.AbortImportButton.UseVisualStyleBackColor = True
        '
        'ImportStatusLabel
        '
        resources.ApplyResources(Me.ImportStatusLabel, "ImportStatusLabel")
        Me.ImportStatusLabel.Name = "ImportStatusLabel"
        '
        'ProgressBar
        '
        resources.ApplyResources(Me.ProgressBar, "ProgressBar")
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'LogRichTextBox
        '
        resources.ApplyResources(Me.LogRichTextBox, "LogRichTextBox")
        Me.LogRichTextBox.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.LogRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LogRichTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.LogRichTextBox.Name = "LogRichTextBox"
        Me.LogRichTextBox.ReadOnly = True
        Me.LogRichTextBox.ShortcutsEnabled = False
        '
        'ButtonFlowPanel
        '
        resources.ApplyResources(Me.ButtonFlowPanel, "ButtonFlowPanel")
        Me.ButtonFlowPanel.Controls.Add(Me.AbortImportButton)
        Me.ButtonFlowPanel.Controls.Add(Me.FormCloseButton)
        Me.ButtonFlowPanel.Name = "ButtonFlowPanel"
        '
        'FormCloseButton
        '
        resources.ApplyResources(Me.FormCloseButton, "FormCloseButton")
        Me.FormCloseButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.FormCloseButton.Name = "FormCloseButton"
        Me.FormCloseButton.UseVisualStyleBackColor = True
        '
        'ProgressPanel
        '
        resources.ApplyResources(Me.ProgressPanel, "ProgressPanel")
        Me.ProgressPanel.Controls.Add(Me.ProgressBar)
        Me.ProgressPanel.Controls.Add(Me.ImportStatusLabel)
        Me.ProgressPanel.Name = "ProgressPanel"
        '
        'MainTableLayoutPanel
        '
        resources.ApplyResources(Me.MainTableLayoutPanel, "MainTableLayoutPanel")
        Me.MainTableLayoutPanel.Controls.Add(Me.ProgressPanel, 0, 0)
        Me.MainTableLayoutPanel.Controls.Add(Me.ButtonFlowPanel, 0, 2)
        Me.MainTableLayoutPanel.Controls.Add(Me.LogRichTextBox, 0, 1)
        Me.MainTableLayoutPanel.Name = "MainTableLayoutPanel"
        '
        'StatusForm
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ControlBox = False
        Me.Controls.Add(Me.MainTableLayoutPanel)
        Me.Name = "StatusForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ButtonFlowPanel.ResumeLayout(False)
        Me.ProgressPanel.ResumeLayout(False)
        Me.ProgressPanel.PerformLayout()
        Me.MainTableLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents AbortImportButton As Button
    Private WithEvents ImportStatusLabel As Label
    Private WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Private WithEvents ButtonFlowPanel As FlowLayoutPanel
    Private WithEvents FormCloseButton As Button
    Private WithEvents LogRichTextBox As RichTextBox
    Private WithEvents ProgressPanel As Panel
    Private WithEvents MainTableLayoutPanel As TableLayoutPanel
End Class
End Namespace
