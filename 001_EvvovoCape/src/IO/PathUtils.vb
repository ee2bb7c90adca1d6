#Region "Imports statements"

Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports Evvovo.Cape.Util

#End Region


Namespace IO
''' <summary>
'''   Methods for convenient processing of file and folder paths.
''' </summary>
Public NotInheritable Class PathUtils

#Region "Private Constructor, because this class should not be instantiated"

    ''' <summary>
    ''' Prevents a default instance of the <see cref="PathUtils"/> class from being created.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

    ''' <summary>
    ''' GetInvalidPathChars leaves out separators and wildcards, so the result can still hold "\" or
    ''' "*". SanitizeFileName below uses the stricter set.
    ''' </summary>
    Public Shared Function SanitizeDirectoryName(directoryName As String) As String

        Return StringUtils.Remove(directoryName, Path.GetInvalidPathChars())
    End Function

    Public Shared Function SanitizeFileName(fileName As String) As String
        Return StringUtils.Remove(fileName, Path.GetInvalidFileNameChars())
    End Function


    ''' <summary>
    '''   Returns a file name that does not currently exist in the file system. Can be used
    '''   to implement simple strategy for renaming files.
    ''' </summary>
    ''' <param name="fileName">
    ''' File name to check.
    ''' </param>
    ''' <returns>
    ''' File name similar to <paramref name="fileName"/> that does not exist in the
    ''' file system, like "MyFile (2).txt".
    ''' </returns>
    ''' <remarks>
    '''   If the input file doesn't yet exist, this method just returns it unmodified.
    ''' </remarks>
    Public Shared Function GetNonExistingFile(fileName As String) As String
        If String.IsNullOrEmpty(fileName) Then Throw New ArgumentException("File name is Null or empty.", "fileName")
        If Not File.Exists(fileName) Then Return fileName

        Dim num As Integer = 0
        Dim dirPath As String = Path.GetDirectoryName(fileName)
        ' A bare name such as "a.txt" has an empty directory part, so the current directory is
        ' searched. Any renamed result is then an absolute path.
        If dirPath.Length = 0 Then dirPath = Directory.GetCurrentDirectory()

        Dim fileBaseName As String = Path.GetFileNameWithoutExtension(fileName)
        Dim fileExt As String = Path.GetExtension(fileName)

        ' The folder is listed once, case-insensitively, as Windows names are. Candidates are
        ' checked against this set instead of the disk. The name is only free as of this listing.
        Dim existingFiles As _
                New HashSet(Of String)(Directory.GetFiles(dirPath, fileBaseName & " (*)" & fileExt),
                                       StringComparer.OrdinalIgnoreCase)

        ' Numbering starts at 1 and takes the first gap. Example: with "Report.txt", "Report
        ' (1).txt" and "Report (2).txt" present, the result is "Report (3).txt".
        Do
            num = num + 1
            fileName = Path.Combine(dirPath, String.Format("{0} ({1}){2}", fileBaseName, num, fileExt))
        Loop While existingFiles.Contains(fileName)

        Return fileName
    End Function


    Public Shared Function MakeRelativeToDirectory(rootDir As String, fullPath As String) As String
        If String.IsNullOrEmpty(rootDir) Then Throw New ArgumentNullException("rootDir")

        ' Without the trailing separator Uri treats the last segment as a file. Example: root
        ' "C:\Data" and "C:\Data\a\b.txt" give "a\b.txt" with it, but "Data\a\b.txt" without it.
        rootDir &= Path.DirectorySeparatorChar
        Return PathUtils.MakeRelativePath(rootDir, fullPath)
    End Function

    Public Shared Function MakeRelativePath(fromPath As String, toPath As String) As String
        If String.IsNullOrEmpty(fromPath) Then Throw New ArgumentNullException("fromPath")
        If String.IsNullOrEmpty(toPath) Then Throw New ArgumentNullException("toPath")

        Dim fromUri As New Uri(Path.GetFullPath(fromPath))
        Dim toUri As New Uri(Path.GetFullPath(toPath))
        ' Uri escapes spaces as "%20" and uses "/"; both are turned back into file system form.
        Return (Uri.UnescapeDataString(fromUri.MakeRelativeUri(toUri).ToString())).Replace("/"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Converts address (e.g. "http://google.com/") to <see cref="Uri"/>.
    ''' </summary>
    ''' <param name="address">Address to the resource, e.g. "http://google.com/"</param>
    ''' <param name="isDirectory">
    ''' Specifies whether <paramref name="address"/> is addressing directory. It ensures
    ''' that the address ends with "/" or "\". Set it to True if your <paramref name="address"/>
    ''' ends with slash and you target this resource as directory.
    ''' </param>
    ''' <returns><see cref="Uri"/> to the <paramref name="address"/>.</returns>
    Public Shared Function ToUri(address As String, isDirectory As Boolean) As Uri

        If String.IsNullOrEmpty(address) Then Throw New ArgumentNullException("address")

        If isDirectory Then
            If Not address.EndsWith("/", StringComparison.Ordinal) AndAlso
               Not address.EndsWith("\", StringComparison.Ordinal) Then

                ' Without a trailing slash, relative URIs resolved against this one would replace
                ' its last segment instead of going inside it.
                address += "/"
            End If
        End If
        Return New Uri(address)
    End Function
End Class
End Namespace
