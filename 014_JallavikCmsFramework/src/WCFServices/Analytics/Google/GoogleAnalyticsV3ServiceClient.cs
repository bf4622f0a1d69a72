/*
 * Client for GoogleAnalyticsV3Service.svc that implements IGoogleAnalyticsV3Manager. Each call
 * runs over a fresh WCF channel from the ServiceClient base, and the channel is closed in a
 * finally block afterwards. The four getters take no arguments and return the service's values for
 * user account, profile id, key file path and email address. RequestInformation is exposed through
 * ICmsObject, so the caller can supply the token, language and preview values read when the
 * channel is created.
 */
using Microsoft.Practices.Unity;

using Jallavik.Cms.Analytics;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.Services;

namespace Jallavik.Cms.Framework.WCFServices.Analytics.Google
{
    public class GoogleAnalyticsV3ServiceClient : ServiceClient<IGoogleAnalyticsV3Manager>, IGoogleAnalyticsV3Manager, ICmsObject
    {

        #region Constructors

        /// <summary>
        /// Unity builds the client through this parameterless constructor; the token overload below
        /// sets the token directly.
        /// </summary>
        [InjectionConstructor]
        public GoogleAnalyticsV3ServiceClient()
            : base("GoogleAnalyticsV3Service.svc")
        {
        }

         /// <summary>
         /// A non-empty token passed here is used as is, with no lookup in RequestInformation or
         /// the cookie.
         /// </summary>
         public GoogleAnalyticsV3ServiceClient(string authenticationToken)
            : base("GoogleAnalyticsV3Service.svc", authenticationToken)
        {
        }


        #endregion

        #region Public Methods

        #region GetUserAccount

        public string GetUserAccount()
        {
            try
            {
                return this.ServiceInstance.GetUserAccount();
            }
            finally
            {
                // The finally block closes or aborts the channel after every getter, so each call
                // opens a new channel.
                this.CloseService();
            }
        }

        #endregion

        #region GetProfileId

        public int GetProfileId()
        {
            try
            {
                return this.ServiceInstance.GetProfileId();
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetKeyFilePath

        public string GetKeyFilePath()
        {
            try
            {
                return this.ServiceInstance.GetKeyFilePath();
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetEmailAddress

        public string GetEmailAddress()
        {
            try
            {
                return this.ServiceInstance.GetEmailAddress();
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #endregion
        #region ICmsObject Members

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation that
        /// ServiceInstance reads when it builds a channel.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return this.RequestInformation;
            }
            set
            {
                this.RequestInformation = value;
            }
        }

        #endregion
    }
}
