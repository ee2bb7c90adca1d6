Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.FormOKButton = New System.Windows.Forms.Button()
        Me.FormCancelButton = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.ArticleDirLabel = New System.Windows.Forms.Label()
        Me.ArticleDirBrowseBox = New Evvovo.Cape.Forms.Controls.DirectoryBrowseBox()
        Me.ImportDirLabel = New System.Windows.Forms.Label()
        Me.ImportDirBrowseBox = New Evvovo.Cape.Forms.Controls.DirectoryBrowseBox()
        Me.ImportVisibleCheckBox = New System.Windows.Forms.CheckBox()
        Me.ImportVisibleLabel = New System.Windows.Forms.Label()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'FormOKButton
        '
        resources.ApplyResources(Me.FormOKButton, "FormOKButton")
        Me.FormOKButton.Name = "FormOKButton"
        Me.FormOKButton.UseVisualStyleBackColor = True
        '
        'FormCancelButton
        '
        resources.ApplyResources(Me.FormCancelButton, "FormCancelButton")
        Me.FormCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.FormCancelButton.Name = "FormCancelButton"
        Me.FormCancelButton.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.Controls.Add(Me.ArticleDirLabel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ArticleDirBrowseBox, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ImportDirLabel, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ImportDirBrowseBox, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.ImportVisibleCheckBox, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.ImportVisibleLabel, 0, 2)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'ArticleDirLabel
        '
        resources.ApplyResources(Me.ArticleDirLabel, "ArticleDirLabel")
        Me.ArticleDirLabel.Name = "ArticleDirLabel"
        '
        'ArticleDirBrowseBox
        '
        Me.ArticleDirBrowseBox.DialogDescription = ""
        resources.ApplyResources(Me.ArticleDirBrowseBox, "ArticleDirBrowseBox")
        Me.ArticleDirBrowseBox.Name = "ArticleDirBrowseBox"
        Me.ArticleDirBrowseBox.SelectedPath = ""
        Me.ToolTip.SetToolTip(Me.ArticleDirBrowseBox, resources.GetString("ArticleDirBrowseBox.ToolTip"))
        '
        'ImportDirLabel
        '
        resources.ApplyResources(Me.ImportDirLabel, "ImportDirLabel")
        Me.ImportDirLabel.Name = "ImportDirLabel"
        '
        'ImportDirBrowseBox
        '
        Me.ImportDirBrowseBox.DialogDescription = ""
        resources.ApplyResources(Me.ImportDirBrowseBox, "ImportDirBrowseBox")
        Me.ImportDirBrowseBox.Name = "ImportDirBrowseBox"
        Me.ImportDirBrowseBox.SelectedPath = ""
        Me.ToolTip.SetToolTip(Me.ImportDirBrowseBox, resources.GetString("ImportDirBrowseBox.ToolTip"))
        '
        'ImportVisibleCheckBox
        '
        resources.ApplyResources(Me.ImportVisibleCheckBox, "ImportVisibleCheckBox")
        Me.ImportVisibleCheckBox.Name = "ImportVisibleCheckBox"
        Me.ToolTip.SetToolTip(Me.ImportVisibleCheckBox, resources.GetString("ImportVisibleCheckBox.ToolTip"))
        Me.ImportVisibleCheckBox.UseVisualStyleBackColor = True
        '
        'ImportVisibleLabel
        '
        resources.ApplyResources(Me.ImportVisibleLabel, "ImportVisibleLabel")
        Me.ImportVisibleLabel.Name = "ImportVisibleLabel"
        '
        'OptionsForm
        '
        Me.AcceptButton = Me.FormOKButton
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.FormCancelButton
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.FormCancelButton)
        Me.Controls.Add(Me.FormOKButton)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents ArticleDirBrowseBox As Evvovo.Cape.Forms.Controls.DirectoryBrowseBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Private WithEvents ArticleDirLabel As Label
    Private WithEvents ImportDirLabel As Label
    Private WithEvents ImportDirBrowseBox As Evvovo.Cape.Forms.Controls.DirectoryBrowseBox
    Private WithEvents FormOKButton As Button
    Private WithEvents FormCancelButton As Button
    Private WithEvents ImportVisibleCheckBox As CheckBox
    Private WithEvents ImportVisibleLabel As Label
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
