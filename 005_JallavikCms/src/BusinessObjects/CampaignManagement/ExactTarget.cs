/*
 * Authenticates a request carrying ExactTargetData and signs the matching CMS user in.
 * Authenticate first validates the data, throwing CmsException when it is null, its customer id is
 * empty or its email is blank, then calls CheckForCMSUserAndLogin. If the customer id is already
 * linked to a user, that user's email must match and the user is logged in by name through
 * IETAuthenticator. Otherwise, when a password is supplied, the user name is looked up with
 * filters, the email checked and the credentials verified. On success the customer id is saved
 * through SaveCustomerId, so later calls take the linked path.
 */
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using Jallavik.Cms.Common;
    using System;
    using System.Linq;
    using global::Jallavik.Cms.User;

    /// <summary>
    /// Exact target Manager
    /// </summary>
    public class ExactTarget : CmsBusinessObject, Cms.CampaignManagement.IExactTargetManager
    {
        #region Construction

        /// <summary>
        /// Private constructor so not to allow creation of this class without EkRequestInformation.
        /// </summary>
        private ExactTarget()
        { }

        /// <summary>
        /// Parameterized constructor
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation object</param>
        public ExactTarget(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Authentication
        #region Mananger DAO Instance Members

        private IETAuthenticator _etAuthenticator;

        
        private IETAuthenticator ETAuthenticator
        {
            get
            {
                // Created on first use unless the test constructor has already injected one.
                return _etAuthenticator ?? (_etAuthenticator = new ETAuthenticator(RequestInformation));
            }
        }
        private IUser _userManager;

        private IUser UserManager
        {
            get
            {
                return _userManager ?? (_userManager = ObjectFactory.GetUser(RequestInformation));
            }
        }

        #endregion
        /// <summary>
        /// Exact Target Authentication
        /// </summary>
        /// <param name="exactTargetData">exactTargetData</param>
        /// <returns>true or false</returns>
        [ValidationMethod]
        public bool Authenticate(Cms.CampaignManagement.ExactTargetData exactTargetData)
        {
            // ValidateToken either returns true or throws, so a false result can only come from
            // the login step.
            var isAuthenticated = ValidateToken(exactTargetData);
            if (isAuthenticated)
                isAuthenticated = CheckForCMSUserAndLogin(exactTargetData);
            return isAuthenticated;
        }

        private bool ValidateToken(Cms.CampaignManagement.ExactTargetData exactTargetData)
        {
            if (exactTargetData == null)
            {
                throw new CmsException("Valid ExactTargetData is required.");
            }
            if (exactTargetData.CustomerId == Guid.Empty || exactTargetData.CustomerId == default(Guid))
            {
                throw new CmsException("Valid ExactTarget CustomerId is required.");
            }
            if (string.IsNullOrWhiteSpace(exactTargetData.Email))
            {
                throw new CmsException("Valid ExactTarget Email is required.");
            }
            return true;
        }

        private bool CheckForCMSUserAndLogin(Cms.CampaignManagement.ExactTargetData exactTargetData)
        {
            var isAuthenticated = false;
            // A customer id that is already linked skips the password check and logs in by user
            // name alone.
            var cmsUser = ETAuthenticator.GetUserByCustomerId(exactTargetData.CustomerId);
            if (cmsUser != null)
            {
                ValidateEmail(cmsUser.Email, exactTargetData.Email);
                isAuthenticated = ForceLogin(cmsUser.Username);
            }
            else
            {
                // When there is no linked user and no password, the method returns false without
                // throwing.
                if (!string.IsNullOrWhiteSpace(exactTargetData.CMSPassword))
                {
                    var userCriteria = new UserCriteria();
                    userCriteria.AddFilter(UserProperty.UserName, CriteriaFilterOperator.EqualTo, exactTargetData.CMSUserName);
                    userCriteria.AddFilter(UserProperty.AccountStatus, CriteriaFilterOperator.EqualTo, 0);
                    userCriteria.AddFilter(UserProperty.UserMemberShipType, CriteriaFilterOperator.EqualTo, 1);
                    var users = UserManager.GetList(userCriteria);
                    if (users != null && users.Any())
                    {
                        // Only the first user matching the name and filters is used.
                        var user = users.FirstOrDefault();
                        if (user != null)
                        {
                            // Membership users are rejected with an exception rather than a false
                            // result.
                            if (user.IsMemberShip)
                                throw new CmsException("Membership Users are not allowed. Please contact your CMS administrator.");

                            ValidateEmail(user.Email, exactTargetData.Email);
                            // A positive id on the returned data means the credentials were
                            // accepted; only then is the customer id saved.
                            var cmsData = UserManager.Login(exactTargetData.CMSUserName, exactTargetData.CMSPassword, "");
                            if (cmsData.Id > 0)
                            {
                                ETAuthenticator.SaveCustomerId(exactTargetData);
                                isAuthenticated = true;
                            }
                        }
                    }
                    else
                    {
                        // No matching user throws rather than returning false.
                        throw new CmsException("Credentials are not valid. Please contact your CMS administrator.");
                    }
                }
            }
            return isAuthenticated;
        }

        /// <summary>
        /// Throws on an empty CMS email or a mismatch. The comparison lowercases both sides, so
        /// "A@B" matches "a@b".
        /// </summary>
        private void ValidateEmail(string cmsEmail,string exactTargetEmail)
        {
            if (string.IsNullOrEmpty(cmsEmail))
            {
                throw new CmsException("CMS User does not have Valid Email.");
            }
            if (string.IsNullOrEmpty(cmsEmail))
            {
                throw new CmsException("ExactTarget user does not have Valid Email.");
            }
            if (cmsEmail.ToLower() != exactTargetEmail.ToLower())
            {
                throw new CmsException("ExactTarget Email did not match with CMS User Email.");
            }
        }
        /// <summary>
        /// Force login exact target user as cms user.
        /// </summary>
        /// <param name="userName">userName</param>
        /// <returns>true or false</returns>
        private bool ForceLogin(string userName)
        {
            // An empty user name returns false without calling the authenticator.
            bool isLogin = false;
            if (!string.IsNullOrEmpty(userName))
            {
                isLogin = ETAuthenticator.ForceLogin(userName);
            }
            return isLogin;
        }

        /// <summary>
        /// Internal Constructor Only used for testing purposes.
        /// </summary>
        /// <param name="requestInformation">Mocked request information provider</param>
        /// <param name="userManager">Mocked user manager</param>
        /// <param name="mockAuthenticator">Mocked authenticator</param>
        internal ExactTarget(IRequestInfoProvider requestInformation, IUser userManager,IETAuthenticator mockAuthenticator)
        {
            // Skips the request-information base constructor and sets RequestInformation from the
            // provider. The injected collaborators fill the backing fields, so the lazy properties
            // never replace them.
            RequestInformation = requestInformation.GetRequestInformation();
            _userManager = userManager;
            _etAuthenticator = mockAuthenticator;
        }
        #endregion Authentication
    }
}
