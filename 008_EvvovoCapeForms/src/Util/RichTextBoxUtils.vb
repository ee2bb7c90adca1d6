Namespace Util
''' <summary>
''' Helpers for RichTextBox.
''' </summary>
Public NotInheritable Class RichTextBoxUtils

	Private Sub New()
	End Sub

	''' <summary>
	''' Appends <paramref name="text"/> at the end of the box in <paramref name="color"/>; the text
	''' typed after it keeps the box's own color.
	''' </summary>
	Public Shared Sub AppendText(box As RichTextBox, text As String, color As Color)
		box.SelectionStart = box.TextLength
		box.SelectionLength = 0
		box.SelectionColor = color
		box.AppendText(text)
		box.SelectionColor = box.ForeColor
	End Sub
End Class
End Namespace
