using System.Linq;
using System.Web;
using Jallavik.Cms.BusinessObjects;

namespace Jallavik.Cms.Localization {
    /// <summary>
    /// To get the language that has been selected by user using Language Selection Control
    /// </summary>
    /// <remarks>
    /// This class retrieves language id set by user from cookie or query string
    ///     1) a language id in the query string wins
    ///     2) otherwise the language id stored in the cookie is used
    ///     3) if neither holds a language, returns 0
    /// </remarks>
    class SelectedLocaleParser: ILocaleParser
    {
        #region varibles

        private const string LanguageQueryStringParamName = "langtype";

        private const string CookieName = "ecm";
        private const string SelectedLanguageCookieKey = "SiteLanguage";

        private HttpRequest request;
        #endregion

        #region public methods

        /// <summary>
        /// Parses current request for the selected language
        /// </summary>
        /// <returns>lanugauge that has been selected by user</returns>
        public int getSelectedLanguageId()
        {
            // This needs a live HttpContext and throws outside a request.
            request = HttpContext.Current.Request;
            int selectedLanguageid = 0;

            //------ FIRST get language id from querystring
            int querySelectedLanguageId = 0;
            // A value that is not numeric leaves the id at 0, so it counts as not selected.
            if (!string.IsNullOrEmpty(request.QueryString[LanguageQueryStringParamName]))
            {
                int.TryParse(request.QueryString[LanguageQueryStringParamName],
                                                                out querySelectedLanguageId);
            }


            //------- SECOND get language id from cookie
            int cookieSelectedLanguageId = 0;
            HttpCookie cookie = RequestInformationManager.GetEcmCookie();
            // The cookie may be missing, and its language entry may be empty or not numeric. Each
            // of these gives 0.
            if (cookie != null && !string.IsNullOrEmpty(cookie[SelectedLanguageCookieKey]))
            {
                int.TryParse(cookie[SelectedLanguageCookieKey],
                                                                out cookieSelectedLanguageId);
            }


            //-------- the query string language overrides the cookie language
            if (cookieSelectedLanguageId != 0)
                selectedLanguageid = cookieSelectedLanguageId;
            // 0 means unset, so a query string of "0" does not override the cookie. With query
            // 1036 and cookie 1033 the result is 1036. With neither, the result is 0.
            if (querySelectedLanguageId != 0)
                selectedLanguageid = querySelectedLanguageId;
            return selectedLanguageid;
        }
        #endregion
    }
}
