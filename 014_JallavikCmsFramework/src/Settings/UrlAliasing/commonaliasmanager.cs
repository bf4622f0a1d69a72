/*
 * Gives two lookups over CMS URL aliases in the current request's content language: the alias text
 * stored for a content item, and the target URL that an incoming Uri resolves to. Each call goes
 * through an alias manager or request manager that is created from ObjectFactory on first use and
 * reused by the instance after that.
 */
using System;
using Jallavik.Cms.Framework;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    public class CommonAliasManager: CmsApi<CommonAliasManager>
    {
        #region Constructors
        public CommonAliasManager() { }
        public CommonAliasManager(ApiAccessMode mode) : base(mode) { }
        #endregion
        #region Members
        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager _requestManager;
        /// <summary>
        /// Cached alias manager; like _requestManager it stays null until its property is first
        /// read.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager m_EkUrlAliasManualBL;
        #endregion
        #region Properties

        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager GetAliasManager
        {

            get
            {
                if (m_EkUrlAliasManualBL == null)
                {
                    m_EkUrlAliasManualBL = Cms.ObjectFactory.GetAliasManager(RequestInformation);
                }
                return m_EkUrlAliasManualBL;
            }
        }

        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager GetRequestManager
        {

            get
            {
                if (_requestManager == null)
                {
                    _requestManager = Cms.ObjectFactory.GetURLRequestManager(RequestInformation);
                }
                return _requestManager;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Returns the alias of the given content in the current content language.
        /// </summary>
        /// <param name="contentId"></param>
        /// <returns></returns>
        public string GetContentAlias(long contentId)
        {
            // Reads Alias directly off the result of GetAlias, so if that result is null for the
            // content item and language, a NullReferenceException is thrown here.
            return GetAliasManager.GetAlias(contentId, RequestInformation.ContentLanguage, Common.EkEnumeration.TargetType.Content).Alias;
        }
        public string GetTarget(Uri url)
        {
            // Returns the empty string instead of null when nothing matches or the match has no
            // TargetURL.
            string str = "";
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aDat = GetRequestManager.GetTarget(url, RequestInformation.ContentLanguage);
            if (aDat != null && !string.IsNullOrEmpty(aDat.TargetURL))
            {
                str = aDat.TargetURL;
            }
            return str;
        }
        #endregion
    }
}
