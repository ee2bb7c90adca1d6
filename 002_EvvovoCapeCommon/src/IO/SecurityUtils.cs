/*
 * Computes which file system rights an access control list grants the current Windows user.
 * GetPermissions walks the explicit and inherited rules, keeps the file system rules whose account
 * the current principal belongs to, converts generic access bits through
 * MapGenericRightsToFileSystemRights, and folds each rule into a running result, stopping once all
 * requested rights are present.
 */
using System;
using System.Security.AccessControl;
using System.Security.Principal;

namespace Evvovo.Cape.Common.IO
{
    /// <summary>
    /// Works out effective file system rights for the current Windows user from an ACL.
    /// </summary>
    public static class SecurityUtils
    {
        // GENERIC_* access bits as they may stand in a FileSystemRights value.
        private const int GenericRead = unchecked((int)0x80000000);
        private const int GenericWrite = 0x40000000;
        private const int GenericExecute = 0x20000000;
        private const int GenericAll = 0x10000000;

        /// <summary>
        /// Turns GENERIC_* bits into the specific FileSystemRights they stand for.
        /// </summary>
        private static FileSystemRights MapGenericRightsToFileSystemRights(FileSystemRights rights)
        {
            int bits = (int)rights;
            // GenericAll returns FullControl at once, which already covers what the other generic
            // bits would add.
            if ((bits & GenericAll) == GenericAll)
                return FileSystemRights.FullControl;
            FileSystemRights mappedRights = 0;
            // Each generic bit adds its own group of specific rights; for example GenericRead with
            // GenericExecute yields ReadData, ReadExtendedAttributes, ReadAttributes,
            // ReadPermissions, Synchronize and ExecuteFile.
            if ((bits & GenericRead) == GenericRead)
                mappedRights = FileSystemRights.ReadData | FileSystemRights.ReadExtendedAttributes |
                    FileSystemRights.ReadAttributes | FileSystemRights.ReadPermissions | FileSystemRights.Synchronize;
            if ((bits & GenericWrite) == GenericWrite)
                mappedRights |= FileSystemRights.AppendData | FileSystemRights.WriteAttributes |
                    FileSystemRights.WriteData | FileSystemRights.WriteExtendedAttributes |
                    FileSystemRights.ReadPermissions | FileSystemRights.Synchronize;
            if ((bits & GenericExecute) == GenericExecute)
                mappedRights |= FileSystemRights.ExecuteFile | FileSystemRights.ReadPermissions |
                    FileSystemRights.ReadAttributes | FileSystemRights.Synchronize;
            return mappedRights;
        }

        /// <summary>
        /// The rights of <paramref name="acl"/> that apply to the current user, scanning the rules
        /// until every right in <paramref name="maxCheckedPermissions"/> is found.
        /// </summary>
        public static FileSystemRights GetPermissions(CommonObjectSecurity acl, FileSystemRights maxCheckedPermissions)
        {
            if (acl == null)
                throw new ArgumentNullException("acl");

            var currentUserPrincipal = new WindowsPrincipal(WindowsIdentity.GetCurrent());
            FileSystemRights rights = 0;
            foreach (AuthorizationRule accessRule in acl.GetAccessRules(true, true, typeof(NTAccount)))
            {
                var fsAccessRule = accessRule as FileSystemAccessRule;
                var account = fsAccessRule == null ? null : fsAccessRule.IdentityReference as NTAccount;
                // Rules of another kind, rules whose identity did not translate to an NTAccount,
                // and rules for an account the current principal is not in are skipped.
                if (account == null || !currentUserPrincipal.IsInRole(account.Value))
                    continue;
                FileSystemRights fileSystemAccessRights = fsAccessRule.FileSystemRights;
                // GenericRead is the sign bit of int, so a negative rights value means that bit is
                // set, and the rule goes through the generic mapping.
                if (fileSystemAccessRights < 0)
                    fileSystemAccessRights = MapGenericRightsToFileSystemRights(fileSystemAccessRights);
                if (fsAccessRule.AccessControlType == AccessControlType.Allow)
                    rights |= fileSystemAccessRights;
                else
                    rights ^= fileSystemAccessRights;
                // Example: with maxCheckedPermissions of ReadData|WriteData, an allow rule
                // granting ReadData keeps the loop going and a later one granting WriteData ends
                // it.
                if ((rights & maxCheckedPermissions) == maxCheckedPermissions)
                    break;
            }
            return rights;
        }
    }
}
