/*
 * Handles a one-way peer message carrying FilteredFileSyncDetails. It first checks that the
 * receiving folder path, the sender hash lookup and the included file names are all present, and
 * that the folder exists on disk. For each included name it then finds files in that folder whose
 * names are wildcard variants of it and computes a hash for each match. Nothing is sent back to
 * the peer; each rejected input only produces a warning line.
 */
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using Jallavik.Sync.Framework;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.Sync.SyncServices
{
    internal static class HandleFileSyncJunkFilesAction
    {
        internal static void HandleOneWayRequestForPeer(object[] parameters)
        {
            if (parameters.Length < 1)
            {
                DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"), "No parameters found.", 2, 16, parameters);
                return;
            }
            // A missing, wrongly typed or incomplete details object is rejected below, because
            // every later step reads these members.
            var content = parameters[0] as FilteredFileSyncDetails;
            if (null == content || string.IsNullOrEmpty(content.ReceivingFolderPath)
            || null == content.SenderFilesHashCodeLookUp || content.SenderFilesHashCodeLookUp.Count < 1
            || null == content.IncludedFileNames || content.IncludedFileNames.Count < 1)
            {
                DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"), "FilteredFileSyncDetails does NOT have adequate details.", 2, 26, content);
                return;
            }

            if (false == Directory.Exists(content.ReceivingFolderPath))
            {
                DebugWriter.WriteLine(WriterCategories.Join("warning", "esync"), "ReceivingFolderPath does NOT exist on disk.", 2, 33, content);
                return;
            }

            DirectoryInfo receivingFolderInfo = new DirectoryInfo(content.ReceivingFolderPath);
            for (int i = 0; i < content.IncludedFileNames.Count; i++)
            {
                string senderFileName = content.IncludedFileNames[i];
                string senderFileExtension = Path.GetExtension(senderFileName);
                // Pattern one puts a wildcard before the extension. For report.txt the extension
                // is .txt, giving report.*.txt, which matches names like report.1.txt. A name with
                // no extension, such as README, gives README.*.
                string senderFileNamePattern1 = (string.IsNullOrEmpty(senderFileExtension) ? senderFileName : senderFileName.Replace(senderFileExtension, "")) + ".*" + senderFileExtension;
                // Pattern two puts a wildcard after the full name, so report.txt gives
                // report.txt.*, which matches report.txt.bak.
                string senderFileNamePattern2 = senderFileName + ".*";

                List<FileInfo> receivingFilesWithPattern = new List<FileInfo>();
                FileInfo[] receivingFiles1 = receivingFolderInfo.GetFiles(senderFileNamePattern1);
                if (Safe.List(receivingFiles1))
                {
                    receivingFilesWithPattern.AddRange(receivingFiles1);
                }

                FileInfo[] receivingFiles2 = receivingFolderInfo.GetFiles(senderFileNamePattern2);
                if (Safe.List(receivingFiles2))
                {
                    receivingFilesWithPattern.AddRange(receivingFiles2);
                }

                Dictionary<FileInfo, string> receivingFilesHashLookUp = new Dictionary<FileInfo, string>();
                for (int f = 0; f < receivingFilesWithPattern.Count; f++)
                {
                    // Each match is keyed by its FileInfo and hashed from its full path through
                    // FileComparisonHelper.
                    receivingFilesHashLookUp.Add(receivingFilesWithPattern[f], FileComparisonHelper.GetFileHash(receivingFilesWithPattern[f].FullName));
                }
                
            }
        }
    }
}
