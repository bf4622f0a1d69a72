/*
 * Four read-only lookups (user account, profile id, key file path, email address) share one
 * pattern: log method entry, run the CMS permission check, delegate to a provider created on first
 * use, and log method exit in a finally block. The permission check rejects a request whose user
 * id is zero or that is flagged as a membership user. It then asks the permission object, taken
 * lazily from the base class's Content member, whether the user may perform IsLoggedIn on users.
 */
using System;
using Jallavik.Cms.Analytics;
using Jallavik.Cms.Analytics.Providers;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;


namespace Jallavik.Cms.BusinessObjects.Analytics
{
    /// <summary>
    /// A collection of helper methods Google Analytics V3 API.
    /// </summary>
    public class GoogleAnalyticsV3Manager : CmsBusinessObject, IGoogleAnalyticsV3Manager
    {
        /// <summary>
        /// Created on the first read of Providerv3 and reused for the rest of this manager's life.
        /// </summary>
        private IGoogleAnalyticsProviderv3 _providerv3;
        /// <summary>
        /// Filled on first read of Permission from the base class's Content member.
        /// </summary>
        private IPermission _permission;


        #region Constructors

        /// <summary>
        /// Being private, it leaves the request-information constructor as the only way to create a
        /// manager from outside.
        /// </summary>
        private GoogleAnalyticsV3Manager()
        {
        }

        public GoogleAnalyticsV3Manager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the permission manager.
        /// </summary>
        /// <value>The permission.</value>
        private IPermission Permission
        {
            // The ??= pattern caches the first non-null Content value; a null result is fetched
            // again on the next access.
            get { return _permission ?? (_permission = Content); }
        }

        private IGoogleAnalyticsProviderv3 Providerv3
        {
            get { return _providerv3 ?? (_providerv3 = new GoogleAnalyticsProviderv3()); }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Gets the user account.
        /// </summary>
        /// <returns></returns>
        public string GetUserAccount()
        {
            Log.WriteStartMethod();

            // The check sits before the try, so when it throws CmsException, WriteEndMethod is not
            // logged for this call.
            CheckCmsPermissions();
            try
            {
                return Providerv3.GetUserAccount();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the profile id.
        /// </summary>
        /// <returns></returns>
        public int GetProfileId()
        {
            Log.WriteStartMethod();

            CheckCmsPermissions();
            try
            {
                return Providerv3.GetProfileId();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the key file path.
        /// </summary>
        /// <returns></returns>
        public string GetKeyFilePath()
        {
            Log.WriteStartMethod();

            CheckCmsPermissions();

            try
            {
                return Providerv3.GetKeyFilePath();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the email address.
        /// </summary>
        /// <returns></returns>
        public string GetEmailAddress()
        {
            Log.WriteStartMethod();
            CheckCmsPermissions();

            try
            {
                return Providerv3.GetEmailAddress();

            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Private Methods

        private void CheckCmsPermissions()
        {
            // Anonymous requests (user id 0) and membership users are turned away before any
            // permission lookup.
            if (RequestInformation.UserId == 0 || Convert.ToBoolean(RequestInformation.IsMembershipUser))
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }

            // A logged-in CMS user passes only when the permission object allows the IsLoggedIn
            // action on users for this user id.
            if (
                !Permission.IsAllowed(RequestInformation.UserId, 0, "users",
                                      "IsLoggedIn", 0))
            {
                throw new CmsException(GetMessage("com: user does not have permission"));
            }
        }

        #endregion
    }
}
