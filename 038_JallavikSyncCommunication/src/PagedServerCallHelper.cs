/*
 * Fetches file metadata for a remote folder over a WCF channel in two stages. A summary call
 * reports success, a request ID and a page count. Each page is then requested by that ID and its
 * index, and appended to one list. The channel manager is closed in every case, including when a
 * call throws.
 */
using Jallavik.Sync.Communication.SiteCommunicationServiceReference;
using Jallavik.FileSync.Common;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.Sync.Communication
{
    internal static class PagedServerCallhelper
    {
        internal static List<CachedFileInfo> GetRemoteFileInfo(string topFolderPath, string wcfUrl, SearchOption option)
        {
            var cm = new ChannelManager<ISiteCommunicationChannel>();
            var proxy = cm.GetNonStreamedChannel(wcfUrl);
            try
            {
                JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                DebugWriter.WriteLine("filesync", "Going to: GetFileInfoSummary()");
                var fileSummaryResponse = proxy.GetFileInfoSummary(topFolderPath, "*.*", option);

                var finalResponseList = new List<CachedFileInfo>();
                if (fileSummaryResponse.Success)
                {   
                    // A null or zero page count means nothing is paged in, so the result stays
                    // empty.
                    if (fileSummaryResponse.PageCount != null && (fileSummaryResponse.PageCount>0 && fileSummaryResponse.PageCount.HasValue))
                    {
                        DebugWriter.WriteLine("filesync", string.Format("Going to: GetPagedFileInfo() {0} times", fileSummaryResponse.PageCount));
                        for (int i = 0; i < fileSummaryResponse.PageCount; i++)
                        {
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            var arrayResponse = proxy.GetPagedFileInfo(fileSummaryResponse.RequestId, i);
                            JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                            // A null page adds nothing, and the loop moves on to the next index.
                            if (arrayResponse != null)
                                finalResponseList.AddRange(arrayResponse);
                        }
                    }
                }
                // An unsuccessful summary returns an empty list rather than throwing.
                return finalResponseList;
            }
            finally
            {
                cm.Close();
            }
        }
    }
}
