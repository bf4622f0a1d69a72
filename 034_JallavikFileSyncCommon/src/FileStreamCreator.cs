/*
 * Opens an existing file for reading, returning null when the path is missing or the open keeps
 * failing. Create checks the path and tries the open. On an IOException it logs the error and,
 * while IsFileLocked reports a sharing or lock violation, calls itself again after a pause.
 * Exceptions that are not IOException are not caught here.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.IO;
    using System.Threading;

    /// <summary>
    /// Static class that creates stream of a file contents.
    /// </summary>
    public static class FileStreamCreator
    {
        /// <summary>
        /// Creates the specified full file name.
        /// </summary>
        /// <param name="fullFileName">Full name of the file.</param>
        /// <param name="retryCount">The retry count.</param>
        /// <returns>Stream, if no exception occurs, otherwise null.</returns>
        public static FileStream Create(string fullFileName, int retryCount = 0)
        {
            // Empty paths and paths that are not existing files, such as folders, return null
            // without trying to open.
            if (string.IsNullOrEmpty(fullFileName) || !File.Exists(fullFileName))
            {
                DebugWriter.WriteLine(
                    WriterCategories.Join("warning", "filesync"),
                    $"File Path '{fullFileName}' does NOT exist on disk. This condition happens when the path is a local/ remote folder (which can happen normally, because such rows are not processed), or it can refer to a file path on another server, in which case, it needs to be investigated. ",
                    1);
                return null;
            }

            FileStream stream = null;

            try
            {
                // FileShare.ReadWrite lets the open succeed while other processes hold the file
                // open for reading or writing.
                stream = new FileStream(fullFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
                DebugWriter.WriteLine("filesync", $"File Stream for '{fullFileName}' created without issues.", 3);
                return stream;
            }
            catch (IOException ioex)
            {
                LogErrorAndDisposeStream(stream, ioex);

                // The first call has retryCount 0 and retries pass 1 through 5; the call with 5
                // does not retry, so there are at most six attempts. Any other IOException goes
                // straight to the warning below.
                if (retryCount < 5 && IsFileLocked(ioex))
                {
                    DebugWriter.WriteLine(
                        WriterCategories.Join("warning", "filesync"),
                        $"Waiting for a minute before trying to read locked file '{fullFileName}' once again.",
                        1);

                    // Each retry waits 30 seconds, so five retries add about two and a half
                    // minutes.
                    Thread.Sleep(30 * 1000);
                    return Create(fullFileName, retryCount + 1);
                }

                DebugWriter.WriteLine(
                    WriterCategories.Join("warning", "filesync"),
                    $"File '{fullFileName}' is still locked after 5 retries, skipping file read.",
                    1);

                return stream;
            }
        }

        /// <summary>
        /// Writes out the exception, then closes any stream that was opened; an error while closing
        /// is only logged.
        /// </summary>
        private static void LogErrorAndDisposeStream(FileStream stream, IOException ioex)
        {
            ConsoleWriter.WriteLine(ioex);

            try
            {
                if (stream != null)
                {
                    stream.Close();
                    stream.Dispose();
                }
            }
            catch(Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Determines whether [is file locked] [the specified ioex].
        /// </summary>
        /// <param name="ioex">The ioex.</param>
        /// <returns>
        ///   <c>true</c> if [is file locked] [the specified ioex]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsFileLocked(IOException ioex)
        {
            // The low 16 bits of an HRESULT hold the Win32 error code; e.g. 0x80070020 masks to
            // 32, ERROR_SHARING_VIOLATION, and 33 is ERROR_LOCK_VIOLATION.
            int errorCode = System.Runtime.InteropServices.Marshal.GetHRForException(ioex) & ((1 << 16) - 1);
            return errorCode == 32 || errorCode == 33;
        }
    }
}
