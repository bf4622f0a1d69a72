/*
 * Abstract base for organization data providers loaded through the .NET provider model. Subclasses
 * implement GetItem to turn an organization name into UserOrganizationData.
 */
using Jallavik.Cms.Common;
using System.Configuration.Provider;

namespace Jallavik.Cms.User
{
    public abstract class UserOrganizationDataProvider : ProviderBase, ICmsObject, IUserOrganization
    {
        #region Members
        private EkRequestInformation _requestInformationInstance;
        #endregion

        #region Properties
        /// <summary>
        /// Plain storage that starts null and holds whatever value was last assigned.
        /// </summary>
        public EkRequestInformation RequestInformation
        {
            get { return _requestInformationInstance; }
            set { _requestInformationInstance = value; }
        }
        #endregion

        #region Public Interface
        public abstract UserOrganizationData GetItem(string organization);
        #endregion
        public UserOrganizationDataProvider() { }
        public UserOrganizationDataProvider(EkRequestInformation requestInformation)
        {
        }
    }
}
