/*
 * Business-layer entry point for organization data that forwards GetItem to the application-wide
 * default provider chosen by UserOrganizationDataProviderManager. Provider is looked up on each
 * access rather than stored, and this manager's RequestInformation is not passed to it.
 */
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.User
{
    public class UserOrganizationManager : CmsBusinessObject, ICmsObject, IUserOrganization
    {
        #region ctor
        public UserOrganizationManager() { }
        public UserOrganizationManager(EkRequestInformation requestInformation)
        {
            base.RequestInformation = requestInformation;
        }
        #endregion

        #region Properties
        public UserOrganizationDataProvider Provider { get { return UserOrganizationDataProviderManager.Provider; } }
        #endregion

        #region Public Interface
        public UserOrganizationData GetItem(string organization)
        {
            return this.Provider.GetItem(organization);
        }
        #endregion
    }
}
