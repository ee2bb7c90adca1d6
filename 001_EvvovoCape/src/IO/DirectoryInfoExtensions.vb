#Region "Imports statements"

Imports System.IO
Imports System.Diagnostics.CodeAnalysis
Imports System.Runtime.CompilerServices
Imports System.Security.AccessControl

#End Region

Namespace IO
''' <summary>
''' Extension methods for <see cref="DirectoryInfo"/>
''' </summary>
Public Module DirectoryInfoExtensions

    ''' <summary>
    '''   Gets the directory of the current or the first parent directory, that exists.
    ''' </summary>
    ''' <param name = "directoryInfo">The <see cref = "DirectoryInfo" />.</param>
    ''' <returns>
    '''   The <see cref = "DirectoryInfo" /> of the first existing parent.
    ''' </returns>
    ''' <remarks>
    '''   If <paramref name = "directoryInfo" /> is root-directory, or no parent could be
    '''   found, <c>null</c>.
    ''' </remarks>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <Extension()>
    Public Function GetExistingDir(ByVal directoryInfo As DirectoryInfo) As DirectoryInfo
        If (directoryInfo Is Nothing) Then Throw New ArgumentNullException("directoryInfo")

        ' Climbs parents recursively. Example: for C:\a\b\c where only C:\a exists, C:\a is
        ' returned. Nothing comes back only when not even the root exists, such as an unmapped
        ' drive.
        Return If((Not directoryInfo.Exists), If((directoryInfo.Parent IsNot Nothing),
                                                 GetExistingDir(directoryInfo.Parent),
                                                 Nothing), directoryInfo)
    End Function

    ''' <summary>
    '''   Copies the content of <paramref name="source" /> directory into the <paramref
    '''    name="target" /> directory. Creates the target directory, if it doesn't exist.
    ''' </summary>
    ''' <param name = "source">The source <see cref = "DirectoryInfo" />.</param>
    ''' <param name = "target">The target <see cref = "DirectoryInfo" />.</param>
    ''' <param name = "recursive">
    '''   <c>true</c> if the content should be copied <paramref name = "recursive" />ly;
    '''   <c>false</c> otherwise.
    ''' </param>
    ''' <seealso cref = "CopyContentTo(DirectoryInfo, String, Boolean)" />
  <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")> _
    <Extension()> _
    Public Sub CopyContentTo(source As DirectoryInfo, target As DirectoryInfo, recursive As Boolean)
        If source Is Nothing Then Throw New ArgumentNullException("source")
        If target Is Nothing Then Throw New ArgumentNullException("target")

        ' Only FullName is used, so a target that does not exist yet is fine; it is created below.
        source.CopyContentTo(target.FullName, recursive)
    End Sub

    ''' <summary>
    '''   Copies the content of <paramref name = "source" /> directory into the <paramref
    '''    name = "targetDirectory" /> directory. Creates the target directory, if it doesn't
    '''   exist.
    ''' </summary>
    ''' <param name="source">The source <see cref="DirectoryInfo"/>.</param>
    ''' <param name="targetDirectory">The target directory.</param>
    ''' <param name="recursive">
    '''   <c>true</c> if the content should be copied <paramref name="recursive" />ly;
    '''   <c>false</c> otherwise.
    ''' </param>
    ''' <seealso cref="CopyContentTo(DirectoryInfo, DirectoryInfo, Boolean)"/>
    <SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods")>
    <SuppressMessage("Microsoft.Design", "CA1054:UriParametersShouldNotBeStrings")>
    <Extension()>
    Public Sub CopyContentTo(source As DirectoryInfo, targetDirectory As String, recursive As Boolean)
        If source Is Nothing Then Throw New ArgumentNullException("source")
        If (String.IsNullOrEmpty(targetDirectory)) Then Throw New ArgumentNullException("targetDirectory")

        ' CreateDirectory also creates any missing parent folders of targetDirectory.
        If (Not Directory.Exists(targetDirectory)) Then
            Directory.CreateDirectory(targetDirectory)
        End If

        ' Subfolders are copied before this level's files. Each recursive call creates its own
        ' target folder, so empty subfolders are copied too. Without recursion, subfolders are
        ' skipped entirely.
        If recursive Then
            For Each sourceDir As DirectoryInfo In source.EnumerateDirectories()

                Dim targetDirPath As String = Path.Combine(targetDirectory, sourceDir.Name)

                sourceDir.CopyContentTo(targetDirPath, recursive)
            Next
        End If

        For Each sourceFile As FileInfo In source.EnumerateFiles()

            Dim targetFilePath As String = Path.Combine(targetDirectory, sourceFile.Name)
            ' Existing target files are always overwritten. Files that are only in the target are
            ' kept, so the result is a merge, not a mirror.
            sourceFile.CopyTo(targetFilePath, True)
        Next
    End Sub


    ''' <summary>
    '''   Deletes the content of the directory.
    ''' </summary>
    ''' <param name="directory">The directory of which the content should be deleted.</param>
    ''' <param name="recursive">
    '''   Whether or not subdirectories should be deleted.
    ''' </param>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <Extension()>
    Public Sub DeleteContent(ByVal directory As DirectoryInfo, ByVal recursive As Boolean)

        If directory Is Nothing Then Throw New ArgumentNullException("directory")

        ' The directory itself always remains. Without recursion its subfolders and their content
        ' are left untouched.
        If recursive Then

            For Each subDirInfo As DirectoryInfo In directory.EnumerateDirectories()
                ' Each subtree is removed in one call. A read-only file makes Delete throw and
                ' stops here, and whatever was deleted before stays deleted.
                subDirInfo.Delete(True)
            Next
        End If
        For Each fileItem As FileInfo In directory.EnumerateFiles()
            fileItem.Delete()
        Next
    End Sub

#Region "HasPermissions()"

    ''' <summary>
    '''   Checks whether the current account has a specific set of permissions for this file.
    ''' </summary>
    ''' <param name="directoryInfo">Directory to check</param>
    ''' <param name="rights">Rights too look for.</param>
    ''' <returns>
    '''   <c>True</c> if the current user has the expected <paramref name="rights" />; <c>False</c> otherwise.
    ''' </returns>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <SuppressMessage("Microsoft.Design", "CA1031: Do not catch general exception types")>
    <Extension()>
    Public Function HasPermissions(ByVal directoryInfo As DirectoryInfo, ByVal rights As FileSystemRights) As Boolean

        If (directoryInfo Is Nothing) Then Throw New ArgumentNullException("directoryInfo")

        Try

            ' The requested rights double as the scan limit so the ACL walk can stop early. An
            ' unreadable ACL counts as lacking the rights.
            Return (SecurityUtils.GetPermissions(directoryInfo.GetAccessControl(), rights) And rights) = rights
        Catch ex As UnauthorizedAccessException

            Return False
        End Try
    End Function

#End Region

#Region "GetPermissions()"

    ''' <summary>
    '''   Gets the real permissions that the current user has to for this file. If the
    '''   permissions are changed afterwards, this may not be correct any more.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1062: Validate arguments of public methods")>
    <SuppressMessage("Microsoft.Design", "CA1031: Do not catch general exception types")>
    <Extension()>
    Public Function GetPermissions(ByVal directoryInfo As DirectoryInfo) As FileSystemRights

        If (directoryInfo Is Nothing) Then Throw New ArgumentNullException("directoryInfo")
        Try

            Dim security As DirectorySecurity = directoryInfo.GetAccessControl()
            Dim rights As FileSystemRights = SecurityUtils.GetPermissions(security, FileSystemRights.FullControl)

            Return rights
        Catch ex As UnauthorizedAccessException


            ' Zero covers both "no rights" and "ACL unreadable"; the two cannot be told apart from
            ' the result.
            Return CType(0, FileSystemRights)
        End Try
    End Function

#End Region
End Module
End Namespace
