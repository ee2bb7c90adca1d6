using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Evvovo.Cape.Common.IO
{
    public static class DirectoryUtils
    {
        /// <summary>
        /// Returns an enumerable collection of file names that match a search
        /// pattern in a specified path, and optionally searches subdirectories.
        /// </summary>
        public static IEnumerable<string> EnumerateFiles(string path, SearchOption searchOption, params string[] searchPatterns)
        {
            // One query per pattern: a name matching several patterns appears several times.
            // Enumeration is deferred, so missing paths fail on iteration.
            var files = Enumerable.Empty<string>();

            foreach (string pattern in searchPatterns)
                files = files.Concat(Directory.EnumerateFiles(path, pattern, searchOption));

            return files;
        }

        /// <summary>
        /// Returns an enumerable collection of file names that match a search
        /// pattern in the current directory, but not its children.
        /// </summary>
        public static IEnumerable<string> EnumerateFiles(string path, params string[] searchPatterns)
        {
            return EnumerateFiles(path, SearchOption.TopDirectoryOnly, searchPatterns);
        }

        /// <summary>
        /// Returns an enumerable collection of directory names that match a search
        /// pattern in a specified path, and optionally searches subdirectories.
        /// </summary>
        public static IEnumerable<string> EnumerateDirectories(string path, SearchOption searchOption, params string[] searchPatterns)
        {
            var directories = Enumerable.Empty<string>();

            foreach (string pattern in searchPatterns)
                directories = directories.Concat(Directory.EnumerateDirectories(path, pattern, searchOption));

            return directories;
        }

        /// <summary>
        /// Returns an enumerable collection of directory names that match a search
        /// pattern in the current directory, but not its children.
        /// </summary>
        /// <see cref="DirectoryUtils.EnumerateDirectories(string,System.IO.SearchOption,string[])"/>
        public static IEnumerable<string> EnumerateDirectories(string path, params string[] searchPatterns)
        {
            return EnumerateDirectories(path, SearchOption.TopDirectoryOnly, searchPatterns);
        }

        /// <summary>
        /// Returns an enumerable collection of file system entry names that match a search
        /// pattern in a specified path, and optionally searches subdirectories.
        /// </summary>
        public static IEnumerable<string> EnumerateFileSystemEntries(string path, SearchOption searchOption, params string[] searchPatterns)
        {
            var entries = Enumerable.Empty<string>();

            foreach (string pattern in searchPatterns)
                entries = entries.Concat(Directory.EnumerateFileSystemEntries(path, pattern, searchOption));

            return entries;
        }

        /// <summary>
        /// Returns an enumerable collection of file system entry names that match a search
        /// pattern in the current directory, but not its children.
        /// </summary>
        public static IEnumerable<string> EnumerateFileSystemEntries(string path, params string[] searchPatterns)
        {
            return EnumerateFileSystemEntries(path, SearchOption.TopDirectoryOnly, searchPatterns);
        }
    }
}
