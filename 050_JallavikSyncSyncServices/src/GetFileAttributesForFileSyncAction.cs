    /*
     * Answers a peer request by filling in the UTC creation, last-access and last-write times for
     * each requested file that exists locally. It returns the whole list inside an ActionResult
     * that is marked successful and serialized to bytes. Entries for missing files come back
     * unchanged, so the caller gets one entry per input unless reading that entry throws.
     */
    using Jallavik.FileSync.Common;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    namespace Jallavik.Sync.SyncServices
    {
        internal static class GetFileAttributesForFileSyncAction
        {
            /// <summary>
            /// Handles the specified remote request.
            /// </summary>
            /// <param name="parameters">Parameters that are being passed into this action.</param>
            internal static byte[] HandleRequestForPeer(object[] parameters)
            {
                // With no parameters there is nothing to answer, so the caller receives null
                // instead of a serialized result.
                if (parameters.Length < 1)
                    return null;

                // The first parameter must be a List of SyncedFileAttributes; any other type
                // becomes null through the as cast.
                List<SyncedFileAttributes> filesInfo = parameters[0] as List<SyncedFileAttributes>;

                if (filesInfo != null)
                {
                    DebugWriter.WriteLine("remfilesync",
                        String.Format("{0} file attributes to process", filesInfo.Count), 2);
                }

                ActionResult<SyncedFileAttributes> ret = new ActionResult<SyncedFileAttributes>();
                ret.Results = new List<SyncedFileAttributes>();
                
                for (int i = 0; i < filesInfo.Count; i++)
                {
                    try
                    {
                        // Each entry is updated in place, so the objects in the caller's input
                        // list also carry the new times.
                        SyncedFileAttributes attrs = filesInfo[i];
                        if (File.Exists(attrs.FullFileName))
                        {
                            FileInfo fi = new FileInfo(attrs.FullFileName);
                            attrs.CreationTimeUtc = fi.CreationTimeUtc;
                            attrs.LastAccessTimeUtc = fi.LastAccessTimeUtc;
                            attrs.LastWriteTimeUtc = fi.LastWriteTimeUtc;

                            ret.Results.Add(attrs);
                        }
                        else
                        {
                            ret.Results.Add(attrs);
                        }
                    }
                    catch(Exception ex)
                    {
                        // A failure on one file is logged, that entry is left out of the results,
                        // and the loop moves on to the next file.
                        ConsoleWriter.WriteLine(ex);
                    }
                }

                ret.Success = true;
                return BinaryObjectSerializer<ActionResult<SyncedFileAttributes>>.Serialize(ret);
            }
        }
    }
