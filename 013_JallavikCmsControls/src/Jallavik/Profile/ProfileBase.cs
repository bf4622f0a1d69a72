/*
 * Abstract base for a user or group profile control that remembers the open accordion tab in a
 * per-user JSON cookie. OnInit turns off response caching and calls GetRequestData, which picks
 * the profile id and loads the matching cookie entry into CookieData. OnLoad raises ProfileRequest
 * only on a non-postback load, then registers scripts and styles on every request. Child controls
 * subscribe to ProfileRequest and the selection events, and SetCookieByForce writes CookieData
 * back. GetRequestData reads ProfileType, so a subclass must set it before OnInit or it stays
 * Group.
 */
using Jallavik.Cms;
using Jallavik.Cms.API;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.UI;

namespace Jallavik.Profile
{
    /// <summary>
    /// T needs a parameterless constructor because GetRequestData starts from a fresh T and reads
    /// the cookie as a List&lt;T&gt;.
    /// </summary>
    public abstract class ProfileBase<T> : System.Web.UI.UserControl, IProfile, IProfileCookieData<T> where T : ProfileData, new()
    {
        /// <summary>
        /// Tree-view tab controls push their node list and root node id here, keyed by their own
        /// Key, from ProfileTreeViewUserControlBase.OnLoad.
        /// </summary>
        public abstract void SetTreeViewData(List<TaxonomyTree> treeViewData, string key);
        public abstract void SetTreeViewRootNodeId(long treeViewRootNodeId, string key);
        public abstract void SetStatus(string status);
        
        public abstract int GetControlIndex(string key);
        public abstract void SetClientDataByForce();

        /// <summary>
        /// The enum names become part of the cookie name ("Group", "User"), and their lower-case
        /// forms become the default tab id ("group", "user").
        /// </summary>
        protected enum ProfileInstance
        {
            Group = 0,
            User = 1
        }

        /// <summary>
        /// Sentinel held by FriendsSearchPath until the host assigns a real path.
        /// </summary>
        protected const string PROPERTYNOTSET = "PropertyNotSet";

        /// <summary>
        /// Supplies the current user id for the profile default and the cookie name, and SitePath
        /// for the asset URLs.
        /// </summary>
        protected ContentAPI contentApi;
        protected UserData userData;
        protected GroupData groupData;
        /// <summary>
        /// Writes the cookie in SetCookieByForce, while GetRequestData reads it back with
        /// Json.NET's JsonConvert.
        /// </summary>
        protected JavaScriptSerializer jsonSerializer;

        /// <summary>
        /// The open accordion tab, taken from the cookie or the defaults; activeTabId is sent as
        /// the Key of both selection events.
        /// </summary>
        protected string activeTabId;
        protected int activeTabIndex;
        protected bool hasCalendar;
        protected bool hasBlog;
        protected bool isProfileLocked;

        protected NameValueCollection AccordionTabIndices { get; set; }
        protected long ProfileId { get; set; }
        protected ProfileInstance ProfileType { get; set; }
         
        public T CookieData { get; set; }
        
        public ProfileBase()
        {
            this.contentApi = new ContentAPI();
            this.jsonSerializer = new JavaScriptSerializer();
            this.hasCalendar = false;
            this.hasBlog = false;
            this.AccordionTabIndices = new NameValueCollection();
            // A profile starts locked; IsProfileLocked exposes this read-only, so only subclasses
            // can unlock it.
            this.isProfileLocked = true;
            this.FriendsSearchPath = PROPERTYNOTSET;
        }

        public event EventHandler ProfileRequest;
        public event EventHandler<OnSelectedUserArgs> SelectedUserControl;
        public event EventHandler<OnSelectedGroupArgs> SelectedGroupControl;

        /// <summary>
        /// Subclasses call this to tell subscribed child controls which tab is active, passing
        /// whatever userData holds at that moment.
        /// </summary>
        protected void OnSelectedUserControl()
        {
            if (this.SelectedUserControl != null)
            {
                this.SelectedUserControl(this, new OnSelectedUserArgs { Key = this.activeTabId, ProfileUserData = this.userData });
            }
        }

        protected void OnSelectedGroupControl()
        {
            if (this.SelectedGroupControl != null)
            {
                this.SelectedGroupControl(this, new OnSelectedGroupArgs { Key = this.activeTabId, ProfileGroupData = this.groupData });
            }
        }

        protected void OnProfileRequest()
        {
            if (this.ProfileRequest != null)
            {
                this.ProfileRequest(this, new EventArgs());
            }
        }

        protected override void OnInit(EventArgs e)
        {
            Response.Cache.SetCacheability(HttpCacheability.NoCache);
            Response.AddHeader("pragma", "no-cache");
            Response.Expires = -1;
            this.GetRequestData();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // ProfileRequest fires once, on the first GET. Postbacks skip it, so subscribers do
            // not re-run their initial load.
            if (!IsPostBack)
            {
                OnProfileRequest();
            }
            this.RegisterCssAndJS();
        }

        protected void GetRequestData()
        {
            try
            {
                // A missing or empty "profileid" falls back to the logged-in user, so
                // "?profileid=42" gives 42 and no parameter gives contentApi.UserId. Non-numeric
                // text makes long.Parse throw FormatException, which the ArgumentException handler
                // below does not catch.
                this.ProfileId = string.IsNullOrEmpty(Request.QueryString["profileid"]) ? this.contentApi.UserId : long.Parse(Request.QueryString["profileid"]);
                this.activeTabId = Enum.GetName(typeof(ProfileInstance), this.ProfileType).ToLower();
                this.activeTabIndex = 0;
                this.CookieData = new T();

                // One cookie per profile type per logged-in user; for a User profile and user id 7
                // the name is "Jallavik.Profile.User.UserId.7". Its value is a JSON array of
                // entries, one per profile id.
                var searchString = "Jallavik.Profile." + Enum.GetName(typeof(ProfileInstance), this.ProfileType) +  ".UserId." + this.contentApi.UserId.ToString();
                if (Request.Cookies[searchString] != null)
                {
                    string cookieVal = Request.Cookies[searchString].Value;

                    if (!string.IsNullOrEmpty(cookieVal))
                    {
                        // Picks the entry whose ProfileId matches the profile being shown; if none
                        // matches, the fresh T from above is kept.
                        T cookieData = ((List<T>)JsonConvert.DeserializeObject(cookieVal, typeof(List<T>))).Find((T c) => { return c.ProfileId == this.ProfileId; });
                        if (cookieData != null)
                        {
                            this.CookieData = cookieData;
                        }
                        // Runs even when no entry matched. The fresh T then yields index 0 and a
                        // null AccordionId, so the tab id falls back to the lower-case type name.
                        this.activeTabIndex = this.CookieData.AccordionIndex;
                        this.activeTabId = this.CookieData.AccordionId != null ? this.CookieData.AccordionId : Enum.GetName(typeof(ProfileInstance), this.ProfileType).ToLower();
                    }
                }

                // CookieData is always stamped with the current tab, profile id and type name, so
                // a later SetCookieByForce writes a complete entry.
                this.CookieData.AccordionId = this.activeTabId;
                this.CookieData.AccordionIndex = this.activeTabIndex;
                this.CookieData.ProfileId = this.ProfileId;
                this.CookieData.ProfileType = Enum.GetName(typeof(ProfileInstance), this.ProfileType);

            }
            catch (ArgumentException ae)
            {
                // Only the message is carried into the new exception; the original stack trace and
                // inner exception are not kept.
                throw new ArgumentException(ae.Message);
            }
        }

        /// <summary>
        /// Turns a "~/" path into an application-absolute URL ready for appended query parameters.
        /// With app path "/site", "~/find.aspx" becomes "/site/find.aspx?", "~/find.aspx?a=1"
        /// becomes "/site/find.aspx?a=1&amp;", and a path already ending in "&amp;" is left as is.
        /// Every "~/" in the string is replaced.
        /// </summary>
        protected string FixSearchPath(string userGivenPath)
        {
            string pathWithTilda = userGivenPath;
            string appPath =  HttpContext.Current.Request.ApplicationPath;
            // A root application path of "/" already ends in a slash, which avoids producing "//".
            if (!appPath.EndsWith("/"))
            {
                appPath += "/";
            }

            pathWithTilda = pathWithTilda.Replace("~/", appPath);

            if (pathWithTilda.Contains("?"))
            {
                pathWithTilda = (pathWithTilda.EndsWith("&")) ? pathWithTilda : pathWithTilda + "&";
            }
            else
            {
                pathWithTilda += "?";
            }

            return pathWithTilda;
        }

        /// <summary>
        /// Registers the managed library scripts first, then the gallery plugins and profile.js
        /// from SitePath + "profile/". Each site-relative file gets its own key name. The IE8 and
        /// IE7 style sheets are limited to those browsers.
        /// </summary>
        private void RegisterCssAndJS()
        {
            JS.RegisterJS(this, JS.ManagedScript.ekJQueryUI);
            JS.RegisterJS(this, JS.ManagedScript.JallavikJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikSiteJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikCommonJS);
            JS.RegisterJS(this, JS.ManagedScript.ekJson);
            JS.RegisterJS(this, JS.ManagedScript.ekJSON2);
            JS.RegisterJS(this, JS.ManagedScript.JallavikEditLauncherJS);

            JS.RegisterJS(this, JS.ManagedScript.JallavikClientMessagingJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikWorkareaJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikMarkupJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikSpinnerJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikModalJS);
            JS.RegisterJS(this, JS.ManagedScript.JallavikScrollToJS);
            JS.RegisterJS(this, contentApi.SitePath + "profile/js/plugins/gallerific/js/jquery.galleriffic.js", "GallerificJS");
            JS.RegisterJS(this, contentApi.SitePath + "profile/js/plugins/gallerific/js/jquery.history.js", "GallerificHistoryJS");
            JS.RegisterJS(this, contentApi.SitePath + "profile/js/plugins/gallerific/js/jquery.opacityrollover.js", "GallerificOpacityRolloverJS");
            JS.RegisterJS(this, contentApi.SitePath + "profile/js/profile.js", "JallavikProfileJS");

            Css.RegisterCss(this, Css.ManagedStyleSheet.ekUiCss);
            Css.RegisterCss(this, contentApi.SitePath + "profile/css/profile.css", "JallavikProfileCss");
            Css.RegisterCss(this, contentApi.SitePath + "profile/css/profile.ie8.css", "JallavikProfileIe8Css", Css.BrowserTarget.IE8);
            Css.RegisterCss(this, contentApi.SitePath + "profile/css/profile.ie7.css", "JallavikProfileIe7Css", Css.BrowserTarget.IE7);
            Css.RegisterCss(this, contentApi.SitePath + "profile/css/blogs.css", "BlogCSS");
        }

        /// <summary>
        /// Uses the same cookie name format as GetRequestData. An unmatched ProfileType leaves the
        /// name empty.
        /// </summary>
        public void SetCookieByForce()
        {
            string searchString = string.Empty;

            switch (this.ProfileType)
            {
                case ProfileInstance.Group:
                    searchString = "Jallavik.Profile.Group.UserId." + this.contentApi.UserId.ToString();
                    break;
                case ProfileInstance.User:
                    searchString = "Jallavik.Profile.User.UserId." + this.contentApi.UserId.ToString();
                    break;
            }
            HttpCookie tellaraManageUserProfileCookie = new HttpCookie(searchString);
            // Brackets wrap the single serialized entry in a JSON array, the shape GetRequestData
            // deserializes. Entries for other profile ids in the old cookie are replaced by this
            // single one.
            tellaraManageUserProfileCookie.Value = "[" + this.jsonSerializer.Serialize(this.CookieData) + "]";
            tellaraManageUserProfileCookie.Path = "/";

            // Path "/" shares the cookie across the site, and the state lapses 20 minutes after
            // the last write.
            tellaraManageUserProfileCookie.Expires = DateTime.UtcNow.AddMinutes(20);

            Response.Cookies.Add(tellaraManageUserProfileCookie);
        }

        public string FriendsSearchPath { get; set; }

        public bool IsProfileLocked
        {
            get
            {
                return this.isProfileLocked;
            }
        }
    }
}
