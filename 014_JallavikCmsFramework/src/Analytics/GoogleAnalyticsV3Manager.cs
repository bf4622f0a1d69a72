namespace Jallavik.Cms.Framework.Analytics
{
    using System;

    using Cms.Analytics;

    /// <summary>
    /// Reads the analytics account settings. Each getter logs any exception and then rethrows it,
    /// so callers still see the failure.
    /// </summary>
    public class GoogleAnalyticsV3Manager : CmsApi<GoogleAnalyticsV3Manager>
    {
        /// <summary>
        /// Created lazily through GoogleService.
        /// </summary>
        private IGoogleAnalyticsV3Manager _googleService = null;

        public GoogleAnalyticsV3Manager()
            : base()
        {
        }

        public GoogleAnalyticsV3Manager(ApiAccessMode mode) : base(mode)
        {

        }

        /// <summary>
        /// Built from RequestInformation on the first read and reused afterwards. There is no
        /// locking, so concurrent first reads may each build one.
        /// </summary>
        protected IGoogleAnalyticsV3Manager GoogleService
        {
            get
            {
                if (null == _googleService)
                {
                    // Being inside the try blocks, an exception thrown while the factory builds
                    // the service is logged by the calling getter too.
                    _googleService = ObjectFactory.GetGoogleAnalyticsV3(this.RequestInformation);
                }
                return _googleService;
            }
        }

        /// <summary>
        /// Gets primary the user account for the active Analytics Provider.
        /// ***Currently, Google Analytics is the only supported provider***.
        /// </summary>
        /// <returns>string</returns>
        public string GetUserAccount()
        {
            try
            {
                return GoogleService.GetUserAccount();
            }
            catch (Exception ex)
            {
                // The exception is logged here and then rethrown, so a caller that logs it again
                // will record it twice.
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace, which throw ex would reset.
                throw;
            }
        }

        /// <summary>
        /// Gets primary the profile id for the active Analytics Provider.
        /// ***Currently, Google Analytics is the only supported provider***.
        /// </summary>
        /// <returns>int</returns>
        public int GetProfileId()
        {
            try
            {
                return GoogleService.GetProfileId();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets primary the private key file path for the active Analytics Provider.
        /// ***Currently, Google Analytics is the only supported provider***.
        /// </summary>
        /// <returns>string</returns>
        public string GetKeyFilePath()
        {
            try
            {
                return GoogleService.GetKeyFilePath();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets email address associated with the active Analytics Provider.
        /// ***Currently, Google Analytics is the only supported provider***.
        /// </summary>
        /// <returns>string</returns>
        public string GetEmailAddress()
        {
            try
            {
                return GoogleService.GetEmailAddress();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
