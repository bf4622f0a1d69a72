/*
 * Looks up the ContentDetail for one content id and language, and picks where to look from the
 * profile's sync direction. ToLocal reads the local database through a connection-string name and
 * GetContentDetailHandler. FromLocal asks the remote site communication service, either by a
 * direct in-process call or over a WCF channel. TwoWay tries the local database first and falls
 * back to the remote service. Null is returned for missing common data, ids below 1, an unhandled
 * direction, or when no detail is found.
 */
using Jallavik.FileSync.Common;
using DataConfiguration = Jallavik.FileSync.Common.DataConfiguration;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// ContentDetailExtractor
    /// </summary>
    internal static class ContentDetailExtractor
    {
        internal static ContentDetail GetContentDetailForSyncParams(ContentSyncCriteria criteria, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData)
        {
            if (null == siteDbCommonData)
            {
                DebugWriter.WriteLine("contentdp", "Cannot proceed further as siteDbCommonData is NULL.");
                return null;
            }

            // Both ids must be at least 1; for example, ContentId 42 with ContentLanguage 0
            // returns null before any database or service call.
            if (criteria.ContentId < 1 || criteria.ContentLanguage < 1)
            {
                DebugWriter.WriteLine("contentdp", "ContentId or Language cannot be less than 1.");
                return null;
            }

            var siteDbSetList = siteDbCommonData.SiteDbConfigList;
            if (profile.SyncDirection == SyncDirection.ToLocal)
            {
                return GetContentDetailFromLocalDB(criteria, profile, siteDbCommonData, siteDbSetList);
            }
            else if (profile.SyncDirection == SyncDirection.FromLocal)
            {
                return GetContentDetailFromRemoteDB(criteria, profile, siteDbCommonData, siteDbSetList);
            }

            // Two Way sync
            else if (profile.SyncDirection == SyncDirection.TwoWay)
            {
                // Local wins in two-way sync; the remote is asked only when the local lookup
                // yields null, such as when no connection string name resolves or no records come
                // back.
                ContentDetail response = null;
                response = GetContentDetailFromLocalDB(criteria, profile, siteDbCommonData, siteDbSetList);
                if (null != response)
                {
                    return response;
                }
                else
                {
                    return GetContentDetailFromRemoteDB(criteria, profile, siteDbCommonData, siteDbSetList);
                }
            }

            // Any SyncDirection value other than the three handled above reaches this point and
            // yields null.
            return null;
        }

        private static ContentDetail GetContentDetailFromRemoteDB(ContentSyncCriteria criteria, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            DebugWriter.WriteLine("contentdp", "Entered");

            var channel = default(Jallavik.Sync.Communication.SiteCommunicationServiceReference.ISiteCommunicationChannel);
            GetContentDetailEntity entity = null;

            string serviceUrl = ServerUrlParser.GetSiteCommServiceUrl(profile.RemoteUrl);
            
            DebugWriter.WriteLine("contentdp", string.Format("Executing GetContentDetail() on URL: {0}", serviceUrl));

            // When the service URL resolves to this server, the service class is called
            // in-process, which bypasses the channel factory and the remote-call performance
            // counter.
            if (EnvironmentHelper.IsLocalServerCall(serviceUrl))
            {

                entity = new SyncServices.SiteCommunicationService().GetContentDetail(criteria.ContentId, criteria.ContentLanguage, profile.RemoteConnectionInfo, profile.RemoteSitePath);
            }

            else
            {
                // Use WCF client by default
                var factory = new ChannelManager<SiteCommunicationServiceReference.ISiteCommunicationChannel>();
                // The finally block closes the factory even if channel creation or the call
                // throws; the exception still propagates to the caller.
                try
                {
                    channel = factory.GetNonStreamedChannel(serviceUrl);
                    // The counter is incremented before the call, so it also counts calls that
                    // later fail.
                    JallavikWinServicePerfCounters.Default.IncrementRemoteWCFCallsMadeCounter();
                    entity = channel.GetContentDetail(criteria.ContentId, criteria.ContentLanguage, profile.RemoteConnectionInfo, profile.RemoteSitePath);
                }
                finally
                {
                    factory.Close();
                }
            }

            if (null != entity)
            {
                return entity;
            }
            else
            {
                DebugWriter.WriteLine("contentdp", "entity was NULL.");
                return null;
            }
        }

        private static ContentDetail GetContentDetailFromLocalDB(ContentSyncCriteria criteria, BasicSyncProfile profile, ISiteDBCommonData siteDbCommonData, DataConfiguration.SiteDbConfigurationList siteDbSetList)
        {
            string connStringForSite;
            // When no connection string name can be resolved for the profile's connection info and
            // site path, the method returns null without running a query.
            if (ConnStringHelper.GetConnStringName(siteDbCommonData, profile.ConnectionInfo, profile.SitePath, out connStringForSite))
            {
                var handler = new GetContentDetailHandler();
                var parameter = new GetContentDetailParameter { ConnectionStringName = connStringForSite, ContentId = criteria.ContentId, ContentLanguageId = criteria.ContentLanguage };
                
                GetContentDetailResult response = handler.Execute(parameter);
                // Only the first record is returned; an unsuccessful result or an empty record
                // list gives null.
                if (response.IsSuccessful() && response.Records.Count > 0)
                {
                    return response.Records[0];
                }
            }

            return null;
        }

    }
}
