/*
 * Signs a CMS user in by user name alone and maps external customer ids to CMS users. ForceLogin
 * calls EkUser.logIn with an empty password and the server name, then loads the user and sets the
 * authentication cookie. SaveCustomerId and GetUserByCustomerId pass through to ExactTargetDAL.
 * The user manager and the DAL are created lazily from the request information.
 */
using System;
using System.Web;
using Jallavik.Cms.Common;
using Jallavik.Cms.User;

namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using Jallavik.Cms.CampaignManagement;

    internal class ETAuthenticator : CmsBusinessObject, IETAuthenticator
    {
        public ETAuthenticator()
        { }

        public ETAuthenticator(EkRequestInformation requestInformation)
            :base(requestInformation)
        { }
        #region Mananger DAO Instance Members

        private IUser _userManager;

        private IUser UserManager
        {
            get
            {
                // Created on first use from the request information and reused afterwards.
                return _userManager ?? (_userManager = ObjectFactory.GetUser(RequestInformation));
            }
        }
        private IExactTargetDAL _exactTargetDal;

        private IExactTargetDAL ExactTargetDal
        {
            get
            {
                return _exactTargetDal ?? (_exactTargetDal = new ExactTargetDAL(RequestInformation));
            }
        }
        #endregion
        /// <summary>
        /// Force login user as admin
        /// </summary>
        /// <param name="userName">userName</param>
        /// <returns>true or false</returns>
        public bool ForceLogin(string userName)
        {
            string serverName = HttpContext.Current.Request.ServerVariables.Get("SERVER_NAME");
            EkUser eUser = new EkUser(RequestInformation);
            // The login results are turned into user data; a positive id is the only sign of
            // success.
            var loginResults = eUser.logIn(userName, "", serverName, "", "", false, Common.EkEnumeration.AutoAddUserTypes.Disabled, true);
            var userData = eUser.ConvertHashTableToUserData(loginResults, userName);
            if (userData.Id > 0)
            {
                // The user id goes onto the manager's request information before the full record
                // is loaded. The login number from the results is then copied in, so the cookie is
                // set from the loaded data with that login id.
                UserManager.RequestInformation.UserId = userData.Id;
                userData = UserManager.GetItem(userData.Id);
                userData.LoginIdentification = loginResults["LoginNumber"].ToString();
                eUser.SetAuthenticationCookie(userData);
                return true;
            }
            return false;
        }
        #region ExactTarget Save And Retrieve Customer Id
        public void SaveCustomerId(ExactTargetData exactTargetData)
        {
            // Stores the link for the user id on the DAL's request information.
            ExactTargetDal.SaveCustomerId(exactTargetData);
        }

        
        /// <summary>
        /// To Get User by customerId
        /// </summary>
        /// <param name="customerId">customerId</param>
        /// <returns>CMSData</returns>
        public UserData GetUserByCustomerId(Guid customerId)
        {
            UserData userData = null;
            // An id of zero or less means no link, and the method returns null.
            long userId = ExactTargetDal.GetUserIdByCustomerId(customerId);
            if (userId > 0)
            {
                userData = UserManager.GetItem(userId);
            }
            return userData;
        }
        #endregion ExactTarget Save And Retrieve Customer Id
    }
}
