' Wraps another article locator and remembers its non-null answers in a case-insensitive
' dictionary. Repeated lookups for the same component number and part preference then skip the
' inner search. The cache lives as long as the object and is never cleared.
Imports System.Collections.Generic

Namespace Util.Articles
Public Class CachedArticleLocatorDecorator
	Implements IArticleLocator

	#Region "Constructor"

		Public Sub New(locator As IArticleLocator)
			_innerLocator = locator
		End Sub

	#End Region

	#Region "Methods"

	Public Function Find(ctx As ImportContext, componentNo As String, preferPart As Boolean) As String Implements IArticleLocator.Find
		Dim result As String = Nothing

		' The NUL separator keeps the preference flag apart from the number: component 123 with
		' preferPart True gives the key 123, NUL, 1.
		Dim key As String = componentNo & vbNullChar & If(preferPart, "1", "0")

		If Not String.IsNullOrEmpty(componentNo) AndAlso _cache.TryGetValue(key, result) Then
			Return result
		End If

		' Misses are not cached, so a lookup that returns Nothing reaches the inner locator again
		' on every call.
		result = _innerLocator.Find(ctx, componentNo, preferPart)

		If (result IsNot Nothing) AndAlso Not String.IsNullOrEmpty(componentNo) Then
			' The key includes preferPart, so each preference keeps its own result.
			_cache(key) = result
		End If

		Return result
	End Function

	<Obsolete("Use overload without articleName instead.")>
	Public Function Find(ctx As ImportContext, componentNo As String, articleName As String, preferPart As Boolean) As String Implements IArticleLocator.Find
		Dim result As String = Nothing
		Dim preference As String = vbNullChar & If(preferPart, "1", "0")

		' The component number is checked before the article name. Both keys use the same suffix
		' and dictionary as the other overload, so an entry stored by either overload can answer
		' the other's lookup.
		If Not String.IsNullOrEmpty(componentNo) AndAlso _cache.TryGetValue(componentNo & preference, result) Then
			Return result
		End If

		If Not String.IsNullOrEmpty(articleName) AndAlso _cache.TryGetValue(articleName & preference, result) Then
			Return result
		End If

		result = _innerLocator.Find(ctx, componentNo, articleName, preferPart)

		If result IsNot Nothing Then
			If Not String.IsNullOrEmpty(componentNo) Then
				_cache(componentNo & preference) = result
			End If

			If Not String.IsNullOrEmpty(articleName) Then
				_cache(articleName & preference) = result
			End If
		End If

		Return result
	End Function

#End Region

#Region "Fields"

	Private _cache As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
	Private _innerLocator As IArticleLocator

#End Region

End Class
End Namespace
