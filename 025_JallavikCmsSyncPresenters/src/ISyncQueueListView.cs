/*
 * View contract for the queue list. The presenter sets the jobs, then Bind shows them.
 */
using System.Collections.Generic;
using Jallavik.Cms.Sync.Client;

namespace Jallavik.Cms.Sync.Presenters
{
    public interface ISyncQueueListView : ISyncView
    {
        List<QueueJobData> QueueJobs { get; set; }
        void Bind();
    }
}
