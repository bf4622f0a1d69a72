/*
 * Supplies system-level tokens for message templates. Setting RequestInfo rebuilds System.SiteUrl
 * from the request's protocol, host, port and site path. Setting either profile template stores
 * the site path joined to the template's file name. Keys pass through the base indexer, which
 * lowercases them.
 */
#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace Jallavik.Cms.Messaging.MessageFormatting {

    /// <summary>
    /// Container for system data that needs to fill tokens in message templates.
    /// </summary>
    [Serializable]
    public class SystemMessageData: MessageTemplateData {

        #region Fields

        /// <summary>
        /// Set _requestInfo before either template property, because their setters read
        /// RequestInfo.SitePath; without it they throw NullReferenceException.
        /// </summary>
        private Common.EkRequestInformation _requestInfo;
        private TemplateData _userProfileTemplate;
        private TemplateData _groupProfileTemplate;

        #endregion
        #region Constructors

        /// <summary>
        /// Default Constructor.
        /// </summary>
        public SystemMessageData () {
        }

        /// <summary>
        /// Constructor for site settings
        /// </summary>
        /// <param name="requestInfo">Object with site settings</param>
        public SystemMessageData (Common.EkRequestInformation requestInfo) {
            this.RequestInfo = requestInfo;
        }

        #endregion

        #region Properties

        /// <value>
        /// RequestInfo
        /// </value>
        public Common.EkRequestInformation RequestInfo {
            get {
                return this._requestInfo;
            }
            set {
                this._requestInfo = value;
                // A null requestInfo leaves the map untouched, so an earlier SiteUrl value stays
                // in place.
                InitializeMap ("System", _requestInfo);
            }
        }

        /// <value>
        /// UserProfileTemplate
        /// </value>
        public TemplateData UserProfileTemplate {
            get {
                return this._userProfileTemplate;
            }
            set {
                this._userProfileTemplate = value;
                // Example: SitePath /site/ and FileName profile.aspx store /site/profile.aspx,
                // because the two parts are joined as-is with no separator added.
                this["System.UserProfileTemplate"] = RequestInfo.SitePath + _userProfileTemplate.FileName;
            }
        }

        /// <value>
        /// GroupProfileTemplate
        /// </value>
        public TemplateData GroupProfileTemplate {
            get {
                return this._groupProfileTemplate;
            }
            set {
                this._groupProfileTemplate = value;
                this["System.GroupProfileTemplate"] = RequestInfo.SitePath + _groupProfileTemplate.FileName;
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Initialize token mappings from objects.
        /// </summary>
        /// <param name="prefix">String</param>
        /// <param name="requestInfo">Object with site settings</param>
        public void InitializeMap (string prefix, Common.EkRequestInformation requestInfo) {
            // Ensures a single dot joins prefix and key, so System becomes System. before SiteUrl
            // is appended.
            if (!prefix.EndsWith (".")) {
                prefix += ".";
            }
            if (requestInfo == null) {
                return;
            }
            this [prefix + "SiteUrl"] = GetSiteUrl (requestInfo);
        }
        #endregion

        #region Overrides
        public override List<string> GetTokenList () {
            var tokenList = new List<string> {
                "@System.SiteUrl@",
                "@System.GroupProfileTemplate@",
                "@System.UserProfileTemplate@"
            };

            return tokenList;
        }

        private string GetSiteUrl (Common.EkRequestInformation requestInfo) {
            string result = "http://";
            if (requestInfo.HttpsProtocol.ToLower () == "on") {
                result = "https://";
            }
            result += requestInfo.HostUrl;
            if (!string.IsNullOrEmpty (requestInfo.HostPort) && requestInfo.HostPort != "80") {
                result += (":" + requestInfo.HostPort);
            }
            result += requestInfo.SitePath;
            // TrimEnd removes every trailing slash, not just one.
            if (result.EndsWith ("/")) {
                result = result.TrimEnd ('/');
            }
            return result;
        }
        #endregion
    }
}
