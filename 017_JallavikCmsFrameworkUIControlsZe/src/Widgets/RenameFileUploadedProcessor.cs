/*
 * Copies the uploaded file named by its GUID to its given name in the same directory, replacing
 * any file already there, and then deletes the GUID file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using File = System.IO.File;

    public class RenameFileUploadedProcessor : IUploadedFileProcessor
    {
        public void ProcessFile(HttpContext context, string directoryPath, string fileGuid, string fileName, string contextParam)
        {
            // Both paths are validated before anything is deleted, so a bad name throws with the
            // directory untouched.
            string destPath = GetPathInDirectory(directoryPath, fileName);
            string srcPath = GetPathInDirectory(directoryPath, fileGuid);

            if (File.Exists(destPath))
            {
                File.Delete(destPath);
            }

            using (var fileStream = File.Create(destPath))
            {
                using (var fileToCopy = File.OpenRead(srcPath))
                {
                    // The copy closes both streams before the source is deleted.
                    fileToCopy.CopyTo(fileStream);
                }
            }

            if (File.Exists(srcPath))
            {
                File.Delete(srcPath);
            }
        }

        private static string GetPathInDirectory(string directoryPath, string name)
        {
            string basePath = Path.GetFullPath(directoryPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string fullPath = Path.GetFullPath(directoryPath + Path.DirectorySeparatorChar + name);
            if (!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
            {
                throw new ArgumentException("Invalid file name");
            }

            return fullPath;
        }
    }
}
