using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>A file and the timestamps it should carry (FileTimestampFixer sets them).</summary>
    public interface IFileAttributes
    {
        string FullFileName { get; set; }

        DateTime CreationTimeUtc { get; set; }

        DateTime LastWriteTimeUtc { get; set; }

        DateTime LastAccessTimeUtc { get; set; }
    }
}
