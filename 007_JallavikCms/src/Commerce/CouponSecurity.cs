namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.User;

    public class CouponSecurity
    {
        #region Public Static Methods

        /// <summary>
        /// Checks whether the current user has add permissions for the specified object
        /// </summary>
        /// <param name="RequestInfo">The RequestInfo object from the originating request.</param>
        /// <returns>True if the user has the required permissions or false if not.</returns>
        public static bool CanAdd(CouponData coupon, EkRequestInformation RequestInfo)
        {
            // Add, update, delete and read all reduce to the same commerce-admin check; the coupon
            // and id arguments are not inspected.
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks whether the current user has update permissions for the specified object
        /// </summary>
        /// <returns>True if the user has the required permissions or false if not.</returns>
        public static bool CanUpdate(CouponData coupon, EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks whether the current user has delete permissions for the specified object
        /// </summary>
        /// <returns>True if the user has the required permissions or false if not.</returns>
        public static bool CanDelete(long id, EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks whether the current user has read permissions
        /// </summary>
        /// <param name="RequestInfo">The RequestInfo object from the originating request.</param>
        /// <returns>True if the user has the required permissions or false if not.</returns>
        public static bool CanRead(EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }
        #endregion
        
        #region Protected Methods

        /// <summary>
        /// Returns true if caller has Commerce roles.. that's it.
        /// </summary>
        protected static bool IsCommerceAdmin(EkRequestInformation RequestInfo)
        {
            // The built-in caller id skips both role and admin checks and is always granted.
            if (RequestInfo.CallerId == EkConstants.BuiltIn) return true;
            
            EkUser UserApi = new EkUser(RequestInfo);

            // Either membership in the CommerceStores role or the users IsAdmin permission is
            // enough.
            return UserApi.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommerceStores, RequestInfo.UserId, false) ||
                UserApi.IsAllowed(RequestInfo.UserId, 0, "users", "IsAdmin", RequestInfo.UserId);
        }

        /// <summary>
        /// Checks to see if the eCommerce License is enabled.
        /// </summary>
        protected static bool IsLicenseValid(EkRequestInformation requestInfo)
        {
            // Reports whether the ECommerce feature is enabled in the license; none of the Can
            // methods call it.
            return DataIO.LicenseManager.LicenseManager.IsFeatureEnable(requestInfo, DataIO.LicenseManager.Feature.eCommerce);
        }
        #endregion
    }
}
