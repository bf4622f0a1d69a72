/*
 * Lists and manages queued synchronization jobs. GetQueueJobs asks a service proxy for this site's
 * job list, identifying the site by its database connection string and physical path. It joins
 * each job with its profile to produce QueueJobData rows, each carrying an HTML summary of the
 * destination server, site path and database. RemoveJobFromQueue and ChangePositionOfJob pass the
 * same connection string and path to the proxy, and the static checks report whether queueing is
 * enabled at EWS level or site level.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Sync.Client;
using Jallavik.FileSync.Common;
using Jallavik.Sync.Entities;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;
using System;

namespace Jallavik.Cms.Sync.Presenters
{
    public class SyncQueuePresenter : SyncPresenterBase
    {
        private ISyncQueueListView _view;
        private readonly SiteAPI _siteApi;
        /// <summary>
        /// Created once per presenter and used for every queue call.
        /// </summary>
        private JallavikServiceProxy EkSvcProxy = new JallavikServiceProxy();
        private ContentAPI capi = new ContentAPI();
        /// <summary>
        /// A single builder is reused for every destination; its ConnectionString is overwritten
        /// per profile before it is read.
        /// </summary>
        private SqlConnectionStringBuilder sqlConnBuilder = new SqlConnectionStringBuilder();
                
        public SyncQueuePresenter(ISyncQueueListView view)
            : base(view)
        {
            if (null == view)
            {
                throw new System.ArgumentNullException("view");
            }

            _view = view;
            _siteApi = new SiteAPI();
        }

        public void InitializeView(int serverType = 0)
        {
            try
            {
                _view.QueueJobs = GetQueueJobs();
                _view.Bind();
            }
            catch (System.Data.SqlClient.SqlException)
            {
                _view.DisplayError("SQL error occurred.");
            }
        }

        public List<QueueJobData> GetQueueJobs()
        {
            List<QueueJobData> data = new List<QueueJobData>();
            List<Job> jobs = null;

            // Trailing backslashes are trimmed from the physical path, so D:\web\site\ becomes
            // D:\web\site, the same form the other proxy calls pass.
            jobs = EkSvcProxy.GetList(GetConnectionString(), capi.RequestInformationRef.PhysicalSitePath.TrimEnd('\\'));

            if (null != jobs)
            {
                foreach (var job in jobs)
                {
                    // Jobs whose profile can no longer be loaded are dropped from the result
                    // rather than shown without a name.
                    Profile profile = Profile.GetProfile(job.ProfileId);

                    if (null != profile)
                    {
                        QueueJobData queueRow = new QueueJobData()
                        {
                            DateQueued = job.DateQueued,
                            ProfileId = job.ProfileId,
                            JobId = job.Id,
                            State = job.State,
                            Position = job.Position,
                            ProfileName = profile.Name,
                            Type = profile.Type,
                            Destination = GetDestinationInfo(profile),
                        };

                        data.Add(queueRow);
                    }
                }
            }

            return data;
        }

        public void RemoveJobFromQueue(Guid id, JobState state)
        {
            EkSvcProxy.RemoveJobFromQueue(id, state, GetConnectionString(), capi.RequestInformationRef.PhysicalSitePath.TrimEnd('\\'));
        }

        public void ChangePositionOfJob(Guid id, long position)
        {
            EkSvcProxy.ChangePositionOfJob(id, position, GetConnectionString(), capi.RequestInformationRef.PhysicalSitePath.TrimEnd('\\'));
        }

        private string GetConnectionString()
        {
            return capi.RequestInformationRef.ConnectionString;
        }

        public static bool IsQueueEnabledAtEWSLevel()
        {
            return SyncQueue.IsQueueEnabledAtEWSLevel();
        }

        public static bool IsQueueEnabledAtSiteLevel()
        {
            return SyncQueue.IsQueueEnabledAtSiteLevel();                        
        }

        private string GetDestinationInfo(Profile profile)
        {
            // Returns an empty string for a null profile.
            string destInfo = string.Empty;

            if (null != profile)
            {
                string destDb = string.Empty;
                string destServer = string.Empty;

                // Without a remote connection string the server and database stay empty, but the
                // HTML still lists all three labels.
                if (!string.IsNullOrEmpty(profile.Parent.RemoteSite.ConnectionString))
                {
                    // Parsing a string such as Data Source=db01;Initial Catalog=cms gives a
                    // DataSource of db01 and an InitialCatalog of cms.
                    sqlConnBuilder.ConnectionString = profile.Parent.RemoteSite.ConnectionString;
                    destDb = sqlConnBuilder.InitialCatalog;
                    destServer = sqlConnBuilder.DataSource;
                }

                StringBuilder infoBuilder = new StringBuilder();
                // The result is an HTML fragment for display, e.g. <b>Server:</b> db01
                // <br/><b>Site Path:</b> ... <br/><b>Database:</b> cms.
                infoBuilder.AppendFormat("<b>Server:</b> {0} <br/>", destServer);
                infoBuilder.AppendFormat("<b>Site Path:</b> {0} <br/>", profile.Parent.RemoteSite.SitePath);
                infoBuilder.AppendFormat("<b>Database:</b> {0}", destDb);
                destInfo = infoBuilder.ToString();
            }

            return destInfo;
        }
    }
}
