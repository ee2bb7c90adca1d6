' Finds a model file by scanning a directory, optionally including subdirectories, for names that
' contain the search value and have a .sld extension. The public lookups skip empty component
' numbers and return Nothing when nothing matches. The older overload falls back to the article
' name when the component number finds no file. The private search chooses between part (.sldprt)
' and assembly (.sldasm) files.
Imports System.Globalization
Imports System.IO
Imports log4net

Namespace Util.Articles
Public Class DirectoryArticleLocator
	Implements IArticleLocator

#Region "Constructor"

	Public Sub New(directory As String, recursive As Boolean)
		_directory = directory
		_recursive = recursive
	End Sub

#End Region

#Region "Methods"

	Public Function Find(ctx As ImportContext, componentNo As String, preferPart As Boolean) As String Implements IArticleLocator.Find
		If _log.IsDebugEnabled Then
			_log.DebugFormat("Looking up item '{0}' in article directory.", componentNo)
		End If
		
		Dim result As String = Nothing

		If Not String.IsNullOrEmpty(componentNo) Then
			result = Find(componentNo, preferPart)
		End If

		Return result
	End Function

	<Obsolete>
	Public Function Find(ctx As ImportContext, componentNo As String, articleName As String, preferPart As Boolean) As String Implements IArticleLocator.Find
		If _log.IsDebugEnabled Then
			_log.DebugFormat("Looking up item '{0}', article '{1}' in article directory.", componentNo, articleName)
		End If

		Dim result As String = Nothing

		If Not String.IsNullOrEmpty(componentNo) Then
			result = Find(componentNo, preferPart)
		End If

		' The article name is tried only when the component number is empty or found no file.
		If (result Is Nothing) AndAlso (Not String.IsNullOrEmpty(articleName)) Then
			If _log.IsDebugEnabled Then
				_log.DebugFormat("Failed to find component '{0}'. Trying article number '{1}' instead.", componentNo, articleName)
			End If

			result = Find(articleName, preferPart)
		End If

		Return result
	End Function

	Private Function Find(findValue As String, preferPart As Boolean) As String
		' The pattern is a substring match, so searching for 123 also hits 41234.sldprt. The .sld*
		' wildcard can admit other extensions, and the loop below ignores them.
		Dim files() As String = Directory.GetFiles(_directory, String.Format(CultureInfo.InvariantCulture, "*{0}*.sld*", findValue), If(_recursive, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
		Dim assemblyMatch As String = Nothing
		Dim preferredExtension As String = If(preferPart, ".sldprt", ".sldasm")
		Dim otherExtension As String = If(preferPart, ".sldasm", ".sldprt")

		For Each file In files
			' Ignore temporary files.
			If Path.GetFileName(file).StartsWith("~", StringComparison.Ordinal) Then
				Continue For
			End If

			' Return first match in preferred format.
			If preferredExtension.Equals(Path.GetExtension(file), StringComparison.OrdinalIgnoreCase) Then
				Return file
			End If

			' No match in preferred format. Go for the other model format then.
			If otherExtension.Equals(Path.GetExtension(file), StringComparison.OrdinalIgnoreCase) Then
				' Only the last matching file in the other format is kept, in the order GetFiles
				' returns them. For example, with preferPart False and only x.sldprt then y.sldprt
				' present, y.sldprt is returned.
				assemblyMatch = file
			End If
		Next

		' Without a preferred match, this is the last other part or assembly file found;
		' Nothing if none.
		Return assemblyMatch
	End Function

#End Region

#Region "Fields"

	Private ReadOnly _directory As String
	Private ReadOnly _recursive As Boolean

	Private Shared ReadOnly _log As ILog = Evvovo.Cape.Util.CapeLog.GetLogger(GetType(DirectoryArticleLocator))

#End Region

End Class
End Namespace
