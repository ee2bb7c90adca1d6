/*
 * Extension methods on FileInfo for copying a file into a directory under its own name and for
 * checking access rights. The other CopyToDirectory overloads funnel into the one taking a path
 * string and an overwrite flag, with overwrite defaulting to false. The permission methods match
 * those on DirectoryInfo but read the file's access control list.
 */
using System;
using System.IO;
using Evvovo.Cape.Common.Util;

namespace Evvovo.Cape.Common.IO
{
    public static class FileInfoExtensions
    {
        /// <summary>
        /// Copies a File to a Directory, using this file's name for the destination file name.
        /// </summary>
        public static FileInfo CopyToDirectory(this FileInfo file, DirectoryInfo targetDir)
        {
            return CopyToDirectory(file, targetDir, false);
        }

        /// <inheritdoc cref="CopyToDirectory(System.IO.FileInfo,System.IO.DirectoryInfo)" />
        public static FileInfo CopyToDirectory(this FileInfo file, string targetDir)
        {
            return CopyToDirectory(file, targetDir, false);
        }

        /// <inheritdoc cref="CopyToDirectory(System.IO.FileInfo,System.IO.DirectoryInfo)" />
        public static FileInfo CopyToDirectory(this FileInfo file, DirectoryInfo targetDir, bool overwrite)
        {
            if (targetDir == null)
                throw new ArgumentNullException("targetDir");

            // Only the full path of the target directory is used, and the directory must already
            // exist for the copy to succeed.
            return CopyToDirectory(file, targetDir.FullName, overwrite);
        }

        /// <inheritdoc cref="CopyToDirectory(System.IO.FileInfo,System.IO.DirectoryInfo)" />
        public static FileInfo CopyToDirectory(this FileInfo file, string targetDir, bool overwrite)
        {
            if (file == null)
                throw new ArgumentNullException("file");

            // Null, empty and whitespace-only paths are all rejected, each with
            // ArgumentNullException.
            if (string.IsNullOrWhiteSpace(targetDir))
                throw new ArgumentNullException("targetDir");

            // The copy keeps the source name, so report.txt copied to D becomes D\report.txt.
            // Without overwrite, an existing target file makes CopyTo throw.
            return file.CopyTo(Path.Combine(targetDir, file.Name), overwrite);
        }

        /// <summary>
        /// Checks file permissions.
        /// </summary>
        public static bool HasPermissions(this FileInfo file, System.Security.AccessControl.FileSystemRights rights)
        {
            if (file == null)
                throw new ArgumentNullException("file");

            try
            {
                // Masking with rights means the result is true only when every requested right is
                // present.
                return (SecurityUtils.GetPermissions(file.GetAccessControl(), rights) & rights) == rights;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
        }

        /// <summary>
        /// Retrieves all file permissions in one operation.
        /// </summary>
        public static System.Security.AccessControl.FileSystemRights GetPermissions(this FileInfo file)
        {
            if (file == null)
                throw new ArgumentNullException("file");

            try
            {
                return SecurityUtils.GetPermissions(file.GetAccessControl(), System.Security.AccessControl.FileSystemRights.FullControl);
            }
            catch (UnauthorizedAccessException)
            {
                // An access error while reading the ACL gives 0, the empty set of rights.
                return 0;
            }
        }
    }
}
