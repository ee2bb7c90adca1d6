''' <summary>
''' Implements the import options by reading and writing the application's My.Settings values
''' directly, so each getter returns the current setting and each setter changes it in memory. The
''' changes are stored only when Save calls My.Settings.Save. DefaultArticleDirectory is read-only
''' here, so callers can fall back to it without being able to change it.
''' </summary>
Public Class SettingsBackedImportOptions
    Implements IImportOptions

    Public Property ArticleDirectory As String Implements IImportOptions.ArticleDirectory
        Get
            Return My.Settings.ArticleDirectory
        End Get
        Set(value As String)
            My.Settings.ArticleDirectory = value
        End Set
    End Property

    Public Property ImportDirectory As String Implements IImportOptions.ImportDirectory
        Get
            Return My.Settings.ImportDirectory
        End Get
        Set(value As String)
            My.Settings.ImportDirectory = value
        End Set
    End Property

    Public Property ImportVisible As Boolean Implements IImportOptions.ImportVisible
        Get
            Return My.Settings.ImportVisible
        End Get
        Set(value As Boolean)
            My.Settings.ImportVisible = value
        End Set
    End Property

    Public ReadOnly Property DefaultArticleDirectory As String Implements IImportOptions.DefaultArticleDirectory
        Get
            Return My.Settings.DefaultArticleDirectory
        End Get
    End Property

    Public Sub Save() Implements IImportOptions.Save
        My.Settings.Save()
    End Sub

End Class
