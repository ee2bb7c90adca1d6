Imports System.IO

Namespace Controls
''' <summary>
''' A folder picker: a text box for the path and a button that opens a folder dialog.
''' </summary>
Public Class DirectoryBrowseBox
	Inherits UserControl

	Private ReadOnly _pathTextBox As New TextBox()
	Private ReadOnly _browseButton As New Button()

	Public Sub New()
		_browseButton.Text = "..."
		_browseButton.Width = 30
		_browseButton.Dock = DockStyle.Right
		_pathTextBox.Dock = DockStyle.Fill
		Controls.Add(_pathTextBox)
		Controls.Add(_browseButton)
		Height = _pathTextBox.PreferredHeight
		AddHandler _browseButton.Click, AddressOf BrowseButtonClick
	End Sub

	Public Property SelectedPath As String
		Get
			Return _pathTextBox.Text
		End Get
		Set(value As String)
			_pathTextBox.Text = value
		End Set
	End Property

	''' <summary>
	''' The text shown above the folder tree of the dialog.
	''' </summary>
	Public Property DialogDescription As String = String.Empty

	''' <summary>
	''' True when the selected path names an existing directory.
	''' </summary>
	Public ReadOnly Property IsValid As Boolean
		Get
			Return Check() = CheckResult.Success
		End Get
	End Property

	''' <summary>
	''' Checks the selected path, with environment variables expanded as its users expand them:
	''' empty or malformed, not found, or an existing directory.
	''' </summary>
	Public Function Check() As CheckResult
		Dim expanded = Environment.ExpandEnvironmentVariables(SelectedPath)
		If String.IsNullOrWhiteSpace(expanded) OrElse expanded.IndexOfAny(Path.GetInvalidPathChars()) >= 0 Then
			Return CheckResult.InvalidPath
		End If
		Return If(Directory.Exists(expanded), CheckResult.Success, CheckResult.NotFound)
	End Function

	''' <summary>
	''' Lets the user pick a folder, starting at the selected path; Cancelled keeps the path.
	''' </summary>
	Public Function Browse() As CheckResult
		Using dialog As New FolderBrowserDialog()
			dialog.Description = DialogDescription
			If Check() = CheckResult.Success Then
				dialog.SelectedPath = SelectedPath
			End If
			If dialog.ShowDialog(Me) <> DialogResult.OK Then
				Return CheckResult.Cancelled
			End If
			SelectedPath = dialog.SelectedPath
		End Using
		Return Check()
	End Function

	Private Sub BrowseButtonClick(sender As Object, e As EventArgs)
		Browse()
	End Sub
End Class
End Namespace
