/*
 * Bundles the file and directory services that Unity injects through the constructor. Both
 * properties stay settable, so either service can be replaced later.
 */
namespace Jallavik.Storage
{
    using Microsoft.Practices.Unity;

    public class StorageContext
    {
        public StorageContext(IFileService file, IDirectoryService directory)
        {
            File = file;
            Directory = directory;
        }

        public IFileService File { get; set; }

        public IDirectoryService Directory { get; set; }
    }
}
