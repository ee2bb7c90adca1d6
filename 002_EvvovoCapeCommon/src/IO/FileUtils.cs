using System;
using System.IO;

namespace Evvovo.Cape.Common.IO
{
    public static class FileUtils
    {
        /// <summary>Creates an empty file (truncating an existing one).</summary>
        public static void CreateEmpty(string path)
        {
            // Buffer size 1 just keeps the stream minimal before it is closed at once.
            File.Create(path, 1).Dispose();
        }

        /// <summary>
        /// Updates the modification time (or creates an empty file if necessary).
        /// </summary>
        public static void Touch(string path)
        {
            if (File.Exists(path))
                File.SetLastWriteTimeUtc(path, DateTime.UtcNow);
            else
                CreateEmpty(path);
        }

        /// <summary>Adds more attributes to the given file.</summary>
        public static void AddAttributes(string path, FileAttributes addAttributes)
        {
            FileAttributes oldAttributes = File.GetAttributes(path);
            FileAttributes newAttributes = oldAttributes | addAttributes;

            // Skipping the write keeps the file untouched when the attributes already match.
            if (oldAttributes != newAttributes) // prevent unnecessary operation
                File.SetAttributes(path, newAttributes);
        }

        /// <summary>Removes attributes from the given file.</summary>
        public static void RemoveAttributes(string path, FileAttributes removeAttributes)
        {
            FileAttributes oldAttributes = File.GetAttributes(path);
            FileAttributes newAttributes = oldAttributes & ~removeAttributes;

            if (oldAttributes != newAttributes) // prevent unnecessary operation
                File.SetAttributes(path, newAttributes);
        }

        /// <summary>
        /// Performs a copy-delete operation, overwriting the target file if it exists.
        /// </summary>
        public static void MoveOverwrite(string sourceFileName, string destFileName)
        {
            // Copy then delete lets the destination be replaced; if deleting fails the file exists
            // in both places.
            File.Copy(sourceFileName, destFileName, true);
            File.Delete(sourceFileName);
        }

        public static void CopyToDirectory(string sourceFileName, string destDirectory, bool overwrite = false)
        {
            string destFileName = Path.Combine(destDirectory, Path.GetFileName(sourceFileName));
            File.Copy(sourceFileName, destFileName, overwrite);
        }

        public static void MoveToDirectory(string sourceFileName, string destDirectory, bool overwrite = false)
        {
            string destFileName = Path.Combine(destDirectory, Path.GetFileName(sourceFileName));

            if (overwrite)
                MoveOverwrite(sourceFileName, destFileName);
            else
                File.Move(sourceFileName, destFileName);
        }
    }
}
