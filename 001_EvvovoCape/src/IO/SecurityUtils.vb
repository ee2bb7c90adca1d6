Imports System.Security.AccessControl
Imports System.IO
Imports System.Security.Principal

Namespace IO

''' <summary>
''' Works out effective file system rights for the current Windows user from an ACL.
''' </summary>
Public NotInheritable Class SecurityUtils

#Region "Private Constructor, because we don't need instances"

    ''' <summary>
    ''' Prevents a default instance of the <see cref="SecurityUtils"/> class from being created.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region "Non-NET compliant function to get permissions"

    ''' <summary>
    ''' Turns GENERIC_* bits into the specific FileSystemRights they stand for. GENERIC_ALL returns
    ''' FullControl at once; the others are combined.
    ''' </summary>
    Private Shared Function MapGenericRightsToFileSystemRights(rights As FileSystemRights) _
        As FileSystemRights

        Dim mappedRights As FileSystemRights

        'Check GENERIC_ALL.

        If (rights And CType(GenericRights.All, FileSystemRights)) = CType(GenericRights.All, FileSystemRights) Then Return FileSystemRights.FullControl
        If (rights And CType(GenericRights.Read, FileSystemRights)) = CType(GenericRights.Read, FileSystemRights) Then _
            mappedRights = FileSystemRights.ReadData Or FileSystemRights.ReadExtendedAttributes Or _
            FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
        If (rights And CType(GenericRights.Write, FileSystemRights)) = CType(GenericRights.Write, FileSystemRights) Then _
            mappedRights = mappedRights Or FileSystemRights.AppendData Or FileSystemRights.WriteAttributes Or _
            FileSystemRights.WriteData Or FileSystemRights.WriteExtendedAttributes Or _
            FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
        If (rights And CType(GenericRights.Execute, FileSystemRights)) = CType(GenericRights.Execute, FileSystemRights) Then _
            mappedRights = mappedRights Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadPermissions Or _
            FileSystemRights.ReadAttributes Or FileSystemRights.Synchronize


        Return mappedRights
    End Function

#End Region

    ''' <summary>
    '''   Retrieves the actual <see cref = "FileSystemRights" /> for a specific <paramref
    '''    name = "acl" />.
    ''' </summary>
    ''' <param name="acl">
    '''   The <see cref = "CommonObjectSecurity" /> for which to get the actual <see
    '''    cref = "FileSystemRights" />.
    ''' </param>
    ''' <param name = "maxCheckedPermissions">The maximum of permissions to check.</param>
    ''' <returns>
    '''   The <see cref = "FileSystemRights" /> of <paramref name="acl" /> that apply to
    '''   this user.
    ''' </returns>
    ''' <remarks>
    '''   This is a way better version than actually implemented in .NET to get file
    '''   permissions. Based on an article on http://www.codeproject.com/KB/files/FileSystemRights.aspx<br/>
    '''  Source for this specific version: http://www.codeproject.com/Articles/12082/How-to-convert-a-DACL-to-a-FileSystemRights-value
    ''' </remarks>
    Public Shared Function GetPermissions(acl As CommonObjectSecurity) As FileSystemRights

        Return GetPermissions(acl, FileSystemRights.FullControl)
    End Function

    Public Shared Function GetPermissions(acl As CommonObjectSecurity, maxCheckedPermissions As FileSystemRights) _
        As FileSystemRights

        If acl Is Nothing Then Throw New ArgumentNullException("acl")

        ' Rules are matched against this identity's user and group memberships, including an
        ' impersonated identity if the thread has one.
        Using currentUserIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim currentUserPrincipal As New WindowsPrincipal(currentUserIdentity)

        Dim rights As FileSystemRights
        Dim deniedRights As FileSystemRights


        ' Both explicit and inherited rules are read, with identities translated to NTAccount so
        ' IsInRole can test them by name.
        For Each accessRule As AuthorizationRule In acl.GetAccessRules(True, True, GetType(NTAccount))

            Dim fsAccessRule As FileSystemAccessRule = TryCast(accessRule, FileSystemAccessRule)
            If fsAccessRule Is Nothing Then Continue For

            ' check whether rule is for current user here to speed up processing because comparing
            ' security identifiers seems to be faster than reading the file system rights

            Dim account As NTAccount = TryCast(fsAccessRule.IdentityReference, NTAccount)
            If account Is Nothing Then Continue For

            ' IsInRole also matches groups, so rules for groups the user belongs to count too.
            If (Not currentUserPrincipal.IsInRole(account.Value)) Then Continue For
            Dim fileSystemAccessRights As FileSystemRights = fsAccessRule.FileSystemRights

            ' just convert values and sum them up
            If (fileSystemAccessRights And CType(&HF0000000, FileSystemRights)) <> 0 Then fileSystemAccessRights = MapGenericRightsToFileSystemRights(fileSystemAccessRights)
            If fsAccessRule.AccessControlType = AccessControlType.Allow Then
                rights = rights Or (fileSystemAccessRights And Not deniedRights)
            Else
                deniedRights = deniedRights Or fileSystemAccessRights
            End If

            ' Stops scanning once every right in maxCheckedPermissions is set. Example: asking
            ' only for ReadData stops at the first rule that grants it.
            If (rights And maxCheckedPermissions) = maxCheckedPermissions Then Exit For
        Next


        Return rights
        End Using
    End Function


#Region "Enum GenericRights (internal)"

    ''' <summary>
    '''   Contains all generic access rights.
    ''' </summary>
    Private Enum GenericRights As Integer
        ''' <summary>
        ''' &amp;H80000000 is beyond the positive Integer range, so Read is negative.
        ''' </summary>
        Read = &H80000000
        Write = &H40000000
        Execute = &H20000000
        All = &H10000000
    End Enum

#End Region
End Class
End Namespace
