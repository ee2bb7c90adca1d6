' Locates an article for a component number, with a flag to prefer a part. The overload that also
' takes an article name is obsolete.
Namespace Util.Articles
Public Interface IArticleLocator
    <Obsolete("Use overload without articleName instead.")>
    Function Find(ctx As ImportContext, componentNo As String, articleName As String, preferPart As Boolean) As String
    Function Find(ctx As ImportContext, componentNo As String, preferPart As Boolean) As String
End Interface
End Namespace
