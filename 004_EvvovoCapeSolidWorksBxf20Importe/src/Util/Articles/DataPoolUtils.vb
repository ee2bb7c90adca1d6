Imports log4net

Namespace Util.Articles
Public NotInheritable Class DataPoolUtils

#Region "Constructors"

	Private Sub New()
		MyBase.New()
	End Sub

#End Region

#Region "Methods"

	''' <summary>
	''' Returns item no form for given file name.
	''' </summary>
	Public Shared Function GetItemNo(fileName As String) As String
		' Null throws; a name that is not a number returns Nothing instead.
		If fileName Is Nothing Then
			Throw New System.ArgumentNullException(NameOf(fileName))
		End If

		Dim dataObjectName = System.IO.Path.GetFileNameWithoutExtension(fileName)

		' In BXF2015 item numbers had a prefix and where longer than 8 digits
		If dataObjectName.Length > 16 AndAlso dataObjectName.StartsWith("A_", System.StringComparison.Ordinal) Then
			_log.DebugFormat("File name '{0}' uses old format. Extracting item no.", dataObjectName)
			dataObjectName = dataObjectName.Substring(2, 8)
		End If

		' Callers must handle Nothing; the file is skipped, not reported as an error.
		If Not StringUtils.IsDigits(dataObjectName) Then
			_log.WarnFormat("File name '{0}' is not an item number. Skipping.", dataObjectName)
			Return Nothing
		End If

		Return dataObjectName
	End Function

#End Region

#Region "Fields"

	Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(DataPoolUtils))

#End Region

End Class
End Namespace
