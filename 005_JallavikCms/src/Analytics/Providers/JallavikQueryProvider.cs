/*
 * Concrete query provider that passes all four report operations unchanged to the
 * BusinessAnalyticsQueryDal held by the base class. Each GetList overload forwards to the DAL
 * overload for the same request type. The DAL property must be assigned before any call, because
 * this class never sets it.
 */
namespace Jallavik.Cms.Analytics.Providers
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Analytics.InternalSupport.DAL;
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

    public class JallavikQueryProvider : BusinessAnalyticsQueryProvider
	{
		#region Constructors

        public JallavikQueryProvider()
		{
			// Empty constructor
		}
		#endregion

		#region Methods

        public override IList<string> GetReportNameList()
        {
            return this.BusinessAnalyticsQueryDal.GetReportNameList();
        }

        public override IList<IAnalyticsEventItem> GetList(IAnalyticsQueryRequest queryRequest)
        {
            return this.BusinessAnalyticsQueryDal.GetList(queryRequest);
        }

        public override IList<IContentEventItem> GetList(IContentQueryRequest queryRequest)
        {
            return this.BusinessAnalyticsQueryDal.GetList(queryRequest);
        }
        
        /// <summary>
        /// Returns once the DAL has applied the update; any exception from the DAL reaches the
        /// caller unwrapped.
        /// </summary>
        public override void UpdateReportData(string eventName, DateTime eventDate)
        {
            this.BusinessAnalyticsQueryDal.UpdateReportData(eventName, eventDate);
        }
        #endregion


    }
}
