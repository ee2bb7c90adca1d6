''' <summary>
''' A class that holds options intended to be persisted such as a default target directory.
''' </summary>
Public Interface IImportOptions
    Property ArticleDirectory As String
    ReadOnly Property DefaultArticleDirectory As String
    Property ImportDirectory As String
    Property ImportVisible As Boolean
    ''' <summary>
    ''' Persists the options. The interface leaves it to callers when to call it.
    ''' </summary>
    Sub Save()
End Interface
