using System;
using System.IO;
using System.Threading;

namespace Jallavik.ASM.AssetConfig.Utilities
{
    /// <summary>
    /// Waits for a file another thread or process holds: tries to open it a few times, half a
    /// second apart, before the caller opens it for good. A file that is not there is left to the
    /// caller.
    /// </summary>
    public static class FileUtils
    {
        private const int Attempts = 10;
        private const int WaitMilliseconds = 500;

        /// <summary>Waits until the file can be opened for writing.</summary>
        public static void TryOpen(string fileName)
        {
            Wait(fileName, FileAccess.ReadWrite, FileShare.None);
        }

        /// <summary>Waits until the file can be opened for reading.</summary>
        public static void TryOpenRead(string fileName)
        {
            Wait(fileName, FileAccess.Read, FileShare.ReadWrite);
        }

        private static void Wait(string fileName, FileAccess access, FileShare share)
        {
            for (int attempt = 1; attempt <= Attempts; attempt++)
            {
                if (!File.Exists(fileName)) return;
                try
                {
                    using (File.Open(fileName, FileMode.Open, access, share))
                    {
                        return;
                    }
                }
                catch (IOException)
                {
                    if (attempt == Attempts) return;
                    Thread.Sleep(WaitMilliseconds);
                }
                catch (UnauthorizedAccessException)
                {
                    return;
                }
            }
        }
    }
}
