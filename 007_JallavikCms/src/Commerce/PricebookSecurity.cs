// ReSharper disable CheckNamespace
namespace Jallavik.Cms.Commerce
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO.LicenseManager;
    using Jallavik.Cms.User;

    /// <summary>
    /// Performs security checks to make sure a user has correct rights to view, add, update, or delete <see cref="Pricebook"/> objects
    /// </summary>
    public class PricebookSecurity
    {
        private const long SystemCallerId = EkConstants.BuiltIn;

        /// <summary>
        /// Checks if a user can add a <see cref="PricebookData"/> object
        /// </summary>
        /// <param name="pricebook">The <see cref="PricebookData"/> object to check</param>
        /// <param name="RequestInfo">The <see cref="EkRequestInformation"/> for the current request</param>
        /// <returns>True if the user can add the <see cref="PricebookData"/> object, false if they can't</returns>
        public static bool CanAdd(PricebookData pricebook, EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks if a user can update a <see cref="PricebookData"/> object
        /// </summary>
        /// <param name="pricebook">The <see cref="PricebookData"/> object to check</param>
        /// <param name="RequestInfo">The <see cref="EkRequestInformation"/> for the current request</param>
        /// <returns>True if the user can update the <see cref="PricebookData"/> object, false if they can't</returns>
        public static bool CanUpdate(PricebookData pricebook, EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks if a user can delete a <see cref="PricebookData"/> object
        /// </summary>
        /// <param name="id">The ID of the <see cref="PricebookData"/> object to check</param>
        /// <param name="RequestInfo">The <see cref="EkRequestInformation"/> for the current request</param>
        /// <returns>True if the user can delete the <see cref="PricebookData"/> object, false if they can't</returns>
        public static bool CanDelete(long id, EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks if a user can read <see cref="PricebookData"/> objects
        /// </summary>
        /// <param name="RequestInfo">The <see cref="EkRequestInformation"/> for the current request</param>
        /// <returns>True if the user can read <see cref="PricebookData"/> objects, false if they can't</returns>
        public static bool CanRead(EkRequestInformation RequestInfo)
        {
            return IsCommerceAdmin(RequestInfo);
        }

        /// <summary>
        /// Checks if the user is a Commerce admin.
        /// </summary>
        /// <param name="RequestInfo">The <see cref="EkRequestInformation"/> for the current request</param>
        /// <returns>True if the user is a Commerce admin, false if they aren't</returns>
        protected static bool IsCommerceAdmin(EkRequestInformation RequestInfo)
        {
            if (RequestInfo.CallerId == SystemCallerId)
                return true;
            
            EkUser userObj = new EkUser(RequestInfo);
            return userObj.IsARoleMember((long)EkEnumeration.CmsRoleIds.CommerceAdmins, RequestInfo.UserId, false) || userObj.IsAllowed(RequestInfo.UserId, 0, "users", "IsAdmin", RequestInfo.UserId);
        }

        protected static bool IsLicenseValid(EkRequestInformation requestInfo)
        {
            return LicenseManager.IsFeatureEnable(requestInfo, Feature.eCommerce);
        }
    }
}
