using System;
using Jallavik.FileSync.Common;
using System.Net;
using System.IO;

namespace Jallavik.Sync.SyncServices
{
    internal static class SharedFileSyncProcessChangeBatchHelper
    {
        /// <summary>
        /// Examines the file records for all files in the remote CMS path to determine if there are any files with invalid UTC date times.
        /// If any are found they are corrected to have the locally reported UTC date time from when they arrived on the remote server.
        /// </summary>
        /// <param name="service"></param>
        internal static void FixFilesWithInvalidTimeStamp(DrareZa service)
        {
            try
            {
                ConsoleWriter.WriteLine("startup", string.Format("Analyzing files within folder: '{0}'", service.RemoteFolderPath));

                FileInfo[] allFiles = (new DirectoryInfo(service.RemoteFolderPath)).GetFiles("*.*", SearchOption.AllDirectories);

                int numCreationTimesCorrected = 0;
                int numLastWriteTimesCorrected = 0;

                for (int i = 0; i < allFiles.Length; i++)
                {
                    // The two counters are passed by ref and accumulate over all files, for the
                    // summary line after the loop.
                    FileTimestampFixer.FixFileWithInvalidTimeStamp(allFiles[i], Dns.GetHostName(), ref numCreationTimesCorrected, ref numLastWriteTimesCorrected);
                }

                ConsoleWriter.WriteLine("startup", string.Format("Fixed Creation Time for '{0}' files and Last Write Time for '{1}' files.", numCreationTimesCorrected, numLastWriteTimesCorrected));
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
            }
        }
    }
}
