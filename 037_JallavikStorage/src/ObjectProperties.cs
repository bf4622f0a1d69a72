/*
 * Holds a file's size, last write time and attributes, as filled in by
 * StorageHelper.GetObjectProperties.
 */
namespace Jallavik.Storage
{
    using System;
    using System.IO;

    public class ObjectProperties
    {
        public long Length = 0;

        public DateTime LastWriteTime = DateTime.UtcNow;

        public FileAttributes Attributes = FileAttributes.Normal;
    }
}
