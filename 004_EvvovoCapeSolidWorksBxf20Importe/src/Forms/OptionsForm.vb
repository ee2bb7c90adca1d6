' Lets the user edit the import settings. The constructor copies the article directory into the
' controls, falling back to the default when it is unset, along with the import directory and
' visibility flag. OK checks both directories before writing them back and saving.
Namespace Forms
Friend Class OptionsForm
    Private ReadOnly _options As IImportOptions

    Public Sub New(options As IImportOptions)
        InitializeComponent()
        _options = options

        ' A Nothing article directory shows the default path instead, so pressing OK then stores
        ' that default as the chosen directory.
        If options.ArticleDirectory IsNot Nothing Then
            ArticleDirBrowseBox.SelectedPath = options.ArticleDirectory
        Else
            ArticleDirBrowseBox.SelectedPath = options.DefaultArticleDirectory
        End If

        ImportDirBrowseBox.SelectedPath = options.ImportDirectory
        ImportVisibleCheckBox.Checked = options.ImportVisible
    End Sub

    Private Sub FormOKButton_Click(sender As Object, e As EventArgs) Handles FormOKButton.Click
        ' Only the first invalid directory is reported. Nothing is saved and the form stays open
        ' until both are valid.
        If Not ArticleDirBrowseBox.IsValid Then
            Windows.Forms.MessageBox.Show(Me, My.Resources.InvalidArticleDirectory, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf Not ImportDirBrowseBox.IsValid Then
            Windows.Forms.MessageBox.Show(Me, My.Resources.InvalidImportDirectory, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            _options.ArticleDirectory = ArticleDirBrowseBox.SelectedPath
            _options.ImportDirectory = ImportDirBrowseBox.SelectedPath
            _options.ImportVisible = ImportVisibleCheckBox.Checked
            _options.Save()
            ' Setting DialogResult before closing makes the caller's ShowDialog return OK.
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub
End Class
End Namespace
