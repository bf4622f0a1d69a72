/*
 * Chooses the query data-access object used by AnalyticsQueryService. When
 * BusinessAnalyticsQueryProviderManager reports providers and its Provider is not null, that
 * provider receives the request information and a direct BusinessAnalyticsQueryDal. The factory
 * then returns a QueryDalWrapper that forwards each of the four query calls to the provider.
 * Otherwise the direct BusinessAnalyticsQueryDal is returned.
 */
#region using

using System;

using Jallavik.Cms;
using Jallavik.Cms.Analytics.InternalSupport.DAL;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

#endregion

namespace Jallavik.Cms.Analytics.InternalSupport.DAL
{
    public static class QueryDalFactory
    {
        public static IBusinessAnalyticsQueryDal CreateQueryDal(EkRequestInformation requestInformation)
        {
            if (BusinessAnalyticsQueryProviderManager.HasProviders())
            {
                var provider = BusinessAnalyticsQueryProviderManager.Provider;
                // Even with providers registered, a null Provider falls through to the direct SQL
                // implementation.
                if (provider != null)
                {
                    provider.RequestInformation = requestInformation;

                    var businessAnalyticsQueryDal = new BusinessAnalyticsQueryDal(requestInformation);
                    var queryDal = new QueryDalWrapper(provider);

                    // The provider is given the direct data-access object so it has the SQL
                    // implementation available; the wrapper only keeps a reference to the
                    // provider, so setting this after creating the wrapper still takes effect.
                    provider.BusinessAnalyticsQueryDal = businessAnalyticsQueryDal;
                    return queryDal;
                }
            }

            return new BusinessAnalyticsQueryDal(requestInformation);
        }
    }

    internal class QueryDalWrapper : IBusinessAnalyticsQueryDal
    {
        private BusinessAnalyticsQueryProvider _provider;
        /// <summary>
        /// Private, so a wrapper can only be made through the constructor that requires a provider.
        /// </summary>
        private QueryDalWrapper()
        {
        }

        public QueryDalWrapper(BusinessAnalyticsQueryProvider provider)
        {
            // Rejecting null here means none of the forwarding methods below needs its own null
            // check.
            if (provider == null)
            {
                throw new ArgumentNullException("BusinessAnalyticsQueryProvider cannot be null");
            }

            _provider = provider;
        }

        public System.Collections.Generic.IList<string> GetReportNameList()
        {
            // Each method passes its arguments and result straight through, with no checks or
            // error handling of its own.
            return _provider.GetReportNameList();
        }

        public System.Collections.Generic.IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest)
        {
            return _provider.GetList(queryRequest);
        }

        public System.Collections.Generic.IList<IContentEventItem> GetList(IContentQueryRequest queryRequest)
        {
            return _provider.GetList(queryRequest);
        }

        public void UpdateReportData(string eventName, DateTime eventDate)
        {
            _provider.UpdateReportData(eventName, eventDate);
        }
    }
}
