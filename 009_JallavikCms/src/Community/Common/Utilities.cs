using Jallavik.Cms.Common;
using Jallavik.Cms.Site;

namespace Jallavik.Cms.Community.Common
{
    /// <summary>
    /// This is used to set translation values
    /// </summary>
    internal class Utilities
    {
        /// <summary>
        /// The helper is built on each call, from the current request, so it uses that request's
        /// language.
        /// </summary>
        static EkMessageHelper MessageHelper
        {
            get
            {
                return new EkMessageHelper(Jallavik.Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            }
        }
        /// <summary>
        /// Overrides existing file "ensure valid language"
        /// The difference is that no information is stored in the session and the language is retreived from the request
        /// In addition when there are conditions that prevent you from continuing the method returns false instead of sending and error
        /// </summary>
        /// <returns></returns>
        public static bool EnsureValidLanguage()
        {
            // A new request-information object is created here, separate from any the caller
            // holds.
            EkRequestInformation reqInfo = new EkRequestInformation();
            if (reqInfo.EnableMultilingual == 1)
            {
                // Multilingual sites need an explicit content language. Without one this returns
                // false instead of raising an error.
                if (reqInfo.ContentLanguage == 0)
                {
                    return false;
                }
            }
            else
            {
                // On single-language sites the default language is always used.
                reqInfo.ContentLanguage = reqInfo.DefaultContentLanguage;
            }
            return true;
        }
        /// <summary>
        /// To Check the User is an Admin or not
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns></returns>
        public static bool IsAdmin(EkRequestInformation requestInformation)
        {
            EkSite SiteApi = new EkSite(requestInformation);
            System.Collections.Hashtable Permissions = SiteApi.GetPermissions(0, 0, "folder");

            // A missing IsAdmin entry counts as not admin, so the cast only runs on a present
            // value.
            return ((Permissions["IsAdmin"] != null) && ((bool)Permissions["IsAdmin"]));
        }

        /// <summary>
        /// Translates the method "key" into a text label, localized for the current language.
        /// This method is for use with Community Server assemblies.
        /// </summary>
        /// <param name="messageTitle">message`key`</param>
        /// <returns></returns>
        public static string GetMessage(string messageTitle) 
        {


            return MessageHelper.GetMessage(messageTitle);
        }

    }
}
