Namespace Util
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleStatusForm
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
		Me.MainBorderPanel = New System.Windows.Forms.Panel()
		Me.MainTableLayout = New System.Windows.Forms.TableLayoutPanel()
		Me.StatusProgressBar = New System.Windows.Forms.ProgressBar()
		Me.SubTitleLabel = New System.Windows.Forms.Label()
		Me.MainTitleLabel = New System.Windows.Forms.Label()
		Me.MainBorderPanel.SuspendLayout()
		Me.MainTableLayout.SuspendLayout()
		Me.SuspendLayout()
		'
		'MainBorderPanel
		'
		Me.MainBorderPanel.AutoSize = True
		Me.MainBorderPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.MainBorderPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.MainBorderPanel.Controls.Add(Me.MainTableLayout)
		Me.MainBorderPanel.Location = New System.Drawing.Point(0, 0)
		Me.MainBorderPanel.Margin = New System.Windows.Forms.Padding(0)
		Me.MainBorderPanel.MaximumSize = New System.Drawing.Size(400, 250)
		Me.MainBorderPanel.Name = "MainBorderPanel"
		Me.MainBorderPanel.Size = New System.Drawing.Size(261, 97)
		Me.MainBorderPanel.TabIndex = 0
		'
		'MainTableLayout
		'
		Me.MainTableLayout.AutoSize = True
		Me.MainTableLayout.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.MainTableLayout.ColumnCount = 1
		Me.MainTableLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.MainTableLayout.Controls.Add(Me.StatusProgressBar, 0, 2)
		Me.MainTableLayout.Controls.Add(Me.SubTitleLabel, 0, 1)
		Me.MainTableLayout.Controls.Add(Me.MainTitleLabel, 0, 0)
		Me.MainTableLayout.GrowStyle = System.Windows.Forms.TableLayoutPanelGrowStyle.FixedSize
		Me.MainTableLayout.Location = New System.Drawing.Point(0, 0)
		Me.MainTableLayout.MaximumSize = New System.Drawing.Size(400, 250)
		Me.MainTableLayout.MinimumSize = New System.Drawing.Size(150, 50)
		Me.MainTableLayout.Name = "MainTableLayout"
		Me.MainTableLayout.Padding = New System.Windows.Forms.Padding(3)
		Me.MainTableLayout.RowCount = 3
		Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.MainTableLayout.RowStyles.Add(New System.Windows.Forms.RowStyle())
		Me.MainTableLayout.Size = New System.Drawing.Size(256, 92)
		Me.MainTableLayout.TabIndex = 0
		'
		'StatusProgressBar
		'
		Me.StatusProgressBar.Dock = System.Windows.Forms.DockStyle.Fill
		Me.StatusProgressBar.Location = New System.Drawing.Point(6, 61)
		Me.StatusProgressBar.MarqueeAnimationSpeed = 200
		Me.StatusProgressBar.Name = "StatusProgressBar"
		Me.StatusProgressBar.Size = New System.Drawing.Size(244, 25)
		Me.StatusProgressBar.TabIndex = 0
		'
		'SubTitleLabel
		'
		Me.SubTitleLabel.AutoSize = True
		Me.SubTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SubTitleLabel.Location = New System.Drawing.Point(6, 36)
		Me.SubTitleLabel.Margin = New System.Windows.Forms.Padding(3)
		Me.SubTitleLabel.Name = "SubTitleLabel"
		Me.SubTitleLabel.Padding = New System.Windows.Forms.Padding(3)
		Me.SubTitleLabel.Size = New System.Drawing.Size(244, 19)
		Me.SubTitleLabel.TabIndex = 1
		Me.SubTitleLabel.Text = "SubTitleLabel"
		Me.SubTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'MainTitleLabel
		'
		Me.MainTitleLabel.AutoSize = True
		Me.MainTitleLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.MainTitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.MainTitleLabel.Location = New System.Drawing.Point(6, 6)
		Me.MainTitleLabel.Margin = New System.Windows.Forms.Padding(3)
		Me.MainTitleLabel.Name = "MainTitleLabel"
		Me.MainTitleLabel.Padding = New System.Windows.Forms.Padding(2)
		Me.MainTitleLabel.Size = New System.Drawing.Size(244, 24)
		Me.MainTitleLabel.TabIndex = 2
		Me.MainTitleLabel.Text = "MainTitleLabel"
		Me.MainTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'SimpleStatusForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoSize = True
		Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.BackColor = System.Drawing.SystemColors.Window
		Me.ClientSize = New System.Drawing.Size(265, 101)
		Me.Controls.Add(Me.MainBorderPanel)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.MaximumSize = New System.Drawing.Size(400, 250)
		Me.Name = "SimpleStatusForm"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "SimpleStatusForm"
		Me.MainBorderPanel.ResumeLayout(False)
		Me.MainBorderPanel.PerformLayout()
		Me.MainTableLayout.ResumeLayout(False)
		Me.MainTableLayout.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Private WithEvents MainBorderPanel As System.Windows.Forms.Panel
	Private WithEvents MainTableLayout As System.Windows.Forms.TableLayoutPanel
	Private WithEvents StatusProgressBar As System.Windows.Forms.ProgressBar
	Private WithEvents SubTitleLabel As System.Windows.Forms.Label
	Private WithEvents MainTitleLabel As System.Windows.Forms.Label
End Class
End Namespace
