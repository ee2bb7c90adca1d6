#Region "Imports statements"

Imports System.IO
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl

#End Region

Namespace IO
''' <summary>
'''   Extensions of <see cref = "FileInfo" />
''' </summary>
Public Module FileInfoExtensions
    ''' <summary>
    '''   Copies a file to an existing directory.
    ''' </summary>
    ''' <param name="file">File to copy.</param>
    ''' <param name = "targetDir">The target directory.</param>
    ''' <returns>The new <see cref = "FileInfo" />.</returns>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <Extension()>
    Public Function CopyToDirectory(ByVal file As FileInfo, ByVal targetDir As DirectoryInfo) As FileInfo

        ' With overwrite False, FileInfo.CopyTo throws IOException if the target file already
        ' exists.
        Return CopyToDirectory(file, targetDir, False)
    End Function

    ''' <summary>
    '''   Copies a file to an existing directory.
    ''' </summary>
    ''' <param name = "file">File to copy.</param>
    ''' <param name = "targetDir">The target directory.</param>
    ''' <returns>The new <see cref = "FileInfo" />.</returns>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <Extension()>
    Public Function CopyToDirectory(ByVal file As FileInfo, ByVal targetDir As String) As FileInfo

        Return CopyToDirectory(file, targetDir, False)
    End Function

    ''' <summary>
    '''   Copies a file to an existing directory, proving the opportunity to overwrite the
    '''   target file.
    ''' </summary>
    ''' <param name="file">File to copy.</param>
    ''' <param name="targetDir">The target directory.</param>
    ''' <param name="overwrite">
    '''   <c>True</c> if the destination file can be overwritten; otherwise, <c>false</c>.
    ''' </param>
    ''' <returns>The new <see cref="FileInfo"/>.</returns>
    <SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods")>
    <Extension()>
    Public Function CopyToDirectory(file As FileInfo, targetDir As DirectoryInfo, overwrite As Boolean) As FileInfo
        ' Checked here because reading FullName on Nothing would throw NullReferenceException
        ' instead.
        If targetDir Is Nothing Then Throw New ArgumentNullException("targetDir")

        Return CopyToDirectory(file, targetDir.FullName, overwrite)
    End Function

    ''' <summary>
    '''   Copies a file to an existing directory, proving the opportunity to overwrite the
    '''   target file.
    ''' </summary>
    ''' <param name="file">File to copy.</param>
    ''' <param name="targetDir">The target directory.</param>
    ''' <param name="overwrite">
    '''   <c>True</c> if the destination file can be overwritten; otherwise, <c>false</c>.
    ''' </param>
    ''' <returns>The new <see cref="FileInfo"/>.</returns>
    <SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods")>
    <SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings")>
    <Extension()>
    Public Function CopyToDirectory(ByVal file As FileInfo, ByVal targetDir As String, ByVal overwrite As Boolean) _
        As FileInfo
        If file Is Nothing Then Throw New ArgumentNullException("file")
        ' Whitespace-only paths are rejected too, still as ArgumentNullException.
        If String.IsNullOrWhiteSpace(targetDir) Then Throw New ArgumentNullException("targetDir")
        ' The copy keeps the source file name. A missing target directory makes CopyTo throw
        ' DirectoryNotFoundException.
        Return file.CopyTo(Path.Combine(targetDir, file.Name), overwrite)
    End Function


#Region "GetPermissions()"

    ''' <summary>
    '''   Checks whether the current account has a specific set of permissions for this file.
    ''' </summary>
    ''' <param name="fileInfo">Fileinfo to check..</param>
    ''' <param name="rights">Rights too look for.</param>
    ''' <returns>
    '''   <c>True</c> if the current user has the expected <paramref name="rights" />; <c>False</c> otherwise.
    ''' </returns>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <SuppressMessage("Microsoft.Design", "CA1031: Do not catch general exception types")>
    <Extension()>
    Public Function HasPermissions(ByVal fileInfo As FileInfo, ByVal rights As FileSystemRights) As Boolean

        If fileInfo Is Nothing Then Throw New ArgumentNullException("fileInfo")

        Try


            ' Passing rights as the limit lets the ACL scan stop early. The And drops any extra
            ' bits that were granted. Only UnauthorizedAccessException is caught; other errors
            ' propagate.
            Return (SecurityUtils.GetPermissions(fileInfo.GetAccessControl(), rights) And rights) = rights
        Catch ex As UnauthorizedAccessException

            Return False
        End Try
    End Function

    ''' <summary>
    '''   Gets the real permissions that the current user has to for this file. If the
    '''   permissions are changed afterwards, this may not be correct any more.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <SuppressMessage("Microsoft.Design", "CA1031: Do not catch general exception types")>
    <Extension()>
    Public Function GetPermissions(ByVal fileInfo As FileInfo) As FileSystemRights

        If fileInfo Is Nothing Then Throw New ArgumentNullException("fileInfo")

        Try

            ' Reading the ACL itself needs ReadPermissions on the file; without it
            ' GetAccessControl throws UnauthorizedAccessException.
            Dim accessControl As FileSystemSecurity = fileInfo.GetAccessControl()
            Dim rights As FileSystemRights = SecurityUtils.GetPermissions(accessControl,
                                                                          FileSystemRights.FullControl)

            Return rights
        Catch ex As UnauthorizedAccessException


            ' Zero means both "no rights" and "the ACL could not be read"; callers cannot tell
            ' them apart.
            Return CType(0, FileSystemRights)
        End Try
    End Function

#End Region
End Module
End Namespace
