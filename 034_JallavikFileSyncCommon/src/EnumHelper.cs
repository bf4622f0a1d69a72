/*
 * Maps an integer library type to a FolderToSync value by comparing it with the hash codes of the
 * two CMSLibraryType members it knows.
 */
using System.Xml.Serialization;
using Jallavik.Sync.Framework;

namespace Jallavik.FileSync.Common
{
    internal static class EnumHelper
    {
        internal static FolderToSync? ParseFolderToSync(int libraryType)
        {
            if (libraryType == CMSLibraryType.Images.GetHashCode())
            {
                return FolderToSync.UploadedImages;
            }
            else if (libraryType == CMSLibraryType.Files.GetHashCode())
            {
                return FolderToSync.UploadedFiles;
            }
            else
            {
                // Values matching neither member give null instead of an exception, so callers
                // must check HasValue.
                return null;
            }
        }
    }    
}
