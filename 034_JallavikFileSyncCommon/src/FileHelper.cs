using System.IO;

namespace Jallavik.FileSync.Common
{
    /// <summary>File and folder helpers of the sync and cloud code.</summary>
    public static class FileHelper
    {
        /// <summary>Makes sure the folder exists, creating it and its parents when missing.</summary>
        public static void ValidateDirectoryPath(string directoryPath)
        {
            if (!Directory.Exists(directoryPath))
            {
                Directory.CreateDirectory(directoryPath);
            }
        }

        /// <summary>Copies a folder's files and subfolders into the target folder, replacing files of the same name.</summary>
        public static void CopyDirectory(string sourceDirectory, string targetDirectory)
        {
            ValidateDirectoryPath(targetDirectory);
            CopyFiles(sourceDirectory, targetDirectory, "*");
            foreach (string directory in Directory.GetDirectories(sourceDirectory))
            {
                CopyDirectory(directory, Path.Combine(targetDirectory, Path.GetFileName(directory)));
            }
        }

        /// <summary>Copies the folder's files that match the pattern (not those of its subfolders) into the target folder.</summary>
        public static void CopyFiles(string sourceDirectory, string targetDirectory, string searchPattern)
        {
            ValidateDirectoryPath(targetDirectory);
            foreach (string file in Directory.GetFiles(sourceDirectory, searchPattern))
            {
                File.Copy(file, Path.Combine(targetDirectory, Path.GetFileName(file)), true);
            }
        }

        /// <summary>Moves a file, replacing a file of the same name at the target.</summary>
        public static void SafeMove(string sourceFileName, string destFileName)
        {
            if (File.Exists(destFileName))
            {
                File.Delete(destFileName);
            }

            File.Move(sourceFileName, destFileName);
        }
    }
}
