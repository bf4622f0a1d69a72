/*
 * Concrete event provider with no logic of its own: Log passes each event straight to the
 * BusinessAnalyticsEventDal set on the base class, which must be assigned first.
 */
namespace Jallavik.Cms.Analytics.Providers
{
    using Jallavik.Cms.Analytics.InternalSupport.DAL;
    using Jallavik.Cms.Framework.Analytics.BusinessAnalytics;

    using System.Configuration.Provider;
    using System.Web;
	public class JallavikEventProvider : BusinessAnalyticsEventProvider
	{
		#region Constructors

        public JallavikEventProvider()
		{
			// Empty constructor
		}
		#endregion

		#region Methods

        public override void Log(IAnalyticsEventData eventObject)
        {
            this.BusinessAnalyticsEventDal.Log(eventObject);
        }
		#endregion
	}
}
