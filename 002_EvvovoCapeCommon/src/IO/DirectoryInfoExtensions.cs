/*
 * Extension methods on DirectoryInfo that copy and clear a directory's contents, find the nearest
 * existing ancestor and check access rights. The copy recurses by calling itself on each
 * subdirectory with the matching target path. Both permission methods read the directory's access
 * control list and pass it to SecurityUtils.GetPermissions, and they turn an
 * UnauthorizedAccessException into a no-rights result.
 */
using System;
using System.IO;
using System.Security.AccessControl;

namespace Evvovo.Cape.Common.IO
{
    public static class DirectoryInfoExtensions
    {
        /// <summary>
        /// Copies contents of one directory to another.
        /// </summary>
        public static void CopyContentTo(this DirectoryInfo source, DirectoryInfo target, bool recursive)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (target == null)
                throw new ArgumentNullException("target");

            // Only the target's full path is passed on, so the target need not exist yet.
            CopyContentTo(source, target.FullName, recursive);
        }

        /// <summary>
        /// Copies contents of one directory to another.
        /// </summary>
        public static void CopyContentTo(this DirectoryInfo source, string targetDirectory, bool recursive)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (string.IsNullOrEmpty(targetDirectory))
                throw new ArgumentException("Target directory is null or empty.", "targetDirectory");

            // Creates the target and any missing parents; an existing directory is left as it is.
            Directory.CreateDirectory(targetDirectory);

            // Subdirectories are copied before the files, each into a target subfolder of the same
            // name. Without recursive, only the top-level files are copied.
            if (recursive)
                foreach (var directory in source.EnumerateDirectories())
                {
                    string targetSubDirectory = Path.Combine(targetDirectory, directory.Name);
                    directory.CopyContentTo(targetSubDirectory, recursive);
                }

            foreach (var file in source.EnumerateFiles())
            {
                string targetFile = Path.Combine(targetDirectory, file.Name);
                // Existing files in the target are overwritten. Files that are in the target but
                // not in the source are kept.
                file.CopyTo(targetFile, true);
            }
        }

        /// <summary>
        /// Deletes all contents, but not the directory itself.
        /// </summary>
        public static void DeleteContent(this DirectoryInfo directory, bool recursive)
        {
            if (directory == null)
                throw new ArgumentNullException("directory");

            // With recursive, each subdirectory is deleted with all its content. Without it,
            // subdirectories and their content stay, and only the top-level files are removed.
            if (recursive)
                foreach (var subDirectory in directory.EnumerateDirectories())
                    subDirectory.Delete(recursive);

            foreach (var file in directory.EnumerateFiles())
                file.Delete();
        }

        /// <summary>
        /// Returns the first Directory that actually exists in this directory's path.
        /// </summary>
        public static DirectoryInfo GetExistingDir(this DirectoryInfo directory)
        {
            if (directory == null)
                throw new ArgumentNullException("directory");

            // Walks up through Parent until a directory exists. For a\b\c where only a exists, it
            // returns a; if even the root does not exist, it returns null.
            if (!directory.Exists)
                return directory.Parent != null ? directory.Parent.GetExistingDir() : null;
            
            return directory;
        }

        /// <summary>
        /// Checks file permissions.
        /// </summary>
        public static bool HasPermissions(this DirectoryInfo directory, FileSystemRights rights)
        {
            if (directory == null)
                throw new ArgumentNullException("directory");

            try
            {
                // True only if every requested bit survives the mask; asking for Read and Write
                // when only Read comes back gives false.
                return (SecurityUtils.GetPermissions(directory.GetAccessControl(), rights) & rights) == rights;
            }
            catch (UnauthorizedAccessException)
            {
                return false;
            }
        }

        /// <summary>
        /// Retrieves all file permissions in one operation.
        /// </summary>
        public static FileSystemRights GetPermissions(this DirectoryInfo directory)
        {
            if (directory == null)
                throw new ArgumentNullException("directory");

            try
            {
                // Unlike HasPermissions, the result is returned unmasked, with FullControl passed
                // as the rights argument. An access error gives 0, the empty set of rights.
                return SecurityUtils.GetPermissions(directory.GetAccessControl(), FileSystemRights.FullControl);
            }
            catch (UnauthorizedAccessException)
            {
                return 0;
            }
        }
    }
}
