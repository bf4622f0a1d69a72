/*
 * Web control that loads the site's languages once, in its constructor, into two parallel lists of
 * names and ids. It then answers lookups between the two, validates candidates, and exposes the
 * current and default language. The list comes from an XML document at design time and from a
 * hashtable of hashtables at run time. Which mode applies depends only on whether
 * HttpContext.Current exists. At run time, OnLoad and RenderContents call LanguageLogic, which
 * calls Fill. Fill syncs the SiteLanguage cookie with the current id and redirects the request
 * once, using an rdr query flag to stop a second redirect.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Configuration;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Xml;


namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Returns properties of the language API object.
    /// </summary>
    public class LanguageAPI : WebControl
    {
        private string _SiteLanguage = "English";
        private int _SiteLanguageID = 0;
        private bool _MultiLanguageEnabled = false;
        /// <summary>
        /// IDArray and NameArray are parallel: LanguageFill adds to both in the same step, so index
        /// i of one matches index i of the other. GetLanguage and GetLanguageID depend on that
        /// pairing.
        /// </summary>
        private ArrayList IDArray = new ArrayList();
        private ArrayList NameArray = new ArrayList();
        /// <summary>
        /// Only the run-time branch of LanguageFill sets this, so at design time the default id
        /// stays 0 and the current language stays "English" with id 0.
        /// </summary>
        private int _DefualtLanguageID = 0;
        protected bool Dirty = true;
        protected CmsConnection _connection;

        /// <summary>
        /// Creates the connection on first use. Every read also copies CmsSitePath into
        /// CmsConnection's type-level site path when the two differ, so later calls run against the
        /// path this control resolves.
        /// </summary>
        protected CmsConnection Connection
        {
            get
            {
                if (_connection == null)
                {
                    _connection = new CmsConnection();
                }

                if (CmsConnection.GetSitePath() != this.CmsSitePath)
                {
                    CmsConnection.SetSitePath(this.CmsSitePath);
                }

                return _connection;
            }
            set
            {
                _connection = value;
            }
        }

        [Editor(typeof(SelectWSUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
        , Bindable(true)
        , Category("Jallavik")
        , Description("DESIGN TIME ONLY: Used to find the web service required to access the CMS in Design Time.")
        , DefaultValue(false)
        , Browsable(false)
        , DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)
        ]
        public string CmsSitePath
        {
            get
            {
                // A null or empty site path falls back to the WSPath app setting, which at design
                // time is read from the project's configuration through GetAppSetting.
                if (null == CmsConnection.GetSitePath() || CmsConnection.GetSitePath().Equals(string.Empty))
                {
                    CmsConnection.SetSitePath(this.GetAppSetting("WSPath"));
                }
                return CmsConnection.GetSitePath();
            }
            set
            {
                CmsConnection.SetSitePath(value);
            }
        }

        /// <summary>
        /// In a designer that has a site in design mode, the setting is read from the web
        /// configuration opened through IWebApplication. If that service or its configuration is
        /// missing, the marker strings "APP NULL" or "CONFIG NULL" are returned instead of a
        /// setting. Everywhere else, ConfigurationManager.AppSettings is used.
        /// </summary>
        protected string GetAppSetting(string name)
        {
            if (this.Page != null && this.Page.Site != null && this.Page.Site.DesignMode)
            {
                System.Web.UI.Design.IWebApplication wa = (System.Web.UI.Design.IWebApplication)this.Page.Site.GetService(typeof(System.Web.UI.Design.IWebApplication));
                if (wa != null)
                {
                    System.Configuration.Configuration config = wa.OpenWebConfiguration(true);
                    if (config != null)
                    {
                        return config.AppSettings.Settings[name].Value;
                    }
                    return "CONFIG NULL";
                }
                return "APP NULL";
            }
            return ConfigurationManager.AppSettings[name];
        }
        #region Constructors
        /// <summary>
        /// Because the language list is loaded here, constructing the control needs a reachable
        /// language source. A run-time failure propagates out of the constructor.
        /// </summary>
        public LanguageAPI()
        {
            LanguageFill();
        }
        #endregion

        private void LanguageFill()
        {
            if (DesignTime)
            {
                XmlDocument myNodeList = Connection.GetLanguageList();
                // Each child of the document's first node supplies one language through its Name
                // and ID attributes.
                foreach (XmlNode curNode in myNodeList.FirstChild)
                {
                    NameArray.Add(curNode.Attributes["Name"].Value);
                    IDArray.Add(curNode.Attributes["ID"].Value);
                }
            }
            else
            {
                try
                {
                    // Keys are enumerated in Hashtable order, which is unspecified. List positions
                    // may therefore not follow the order the source returned.
                    Hashtable result = new CmsConnection().GetLanguageListRT();
                    foreach (object item in result.Keys)
                    {
                        Hashtable i = (Hashtable)result[item];
                        NameArray.Add(i["Name"]);
                        IDArray.Add(i["ID"]);
                    }
                    _DefualtLanguageID = Connection.GetDefualtLanguageID();
                    _SiteLanguageID = Connection.GetCurrentLanguageID();
                    // The current id must already be in IDArray here. Otherwise GetLanguage passes
                    // an error to EkException.ThrowException.
                    _SiteLanguage = GetLanguage(_SiteLanguageID);
                    _MultiLanguageEnabled = Connection.GetMultiLangenabledState();
                }
                catch (Exception ex)
                {
                    throw ex;
                }
            }
        }
        private string[] GetLanguageNameAry()
        {
            string[] langNames = new string[NameArray.Count];
            for (int i = 0; i < NameArray.Count; i++)
            {
                // Names are trimmed only in this array copy; NameArray itself keeps the untrimmed
                // values.
                langNames[i] = NameArray[i].ToString().Trim();
            }
            return langNames;
        }
        private int[] GetLanguageIDsAry()
        {
            int[] langIds = new int[IDArray.Count];
            for (int i = 0; i < IDArray.Count; i++)
            {
                // Ids may be strings or boxed numbers. Each is converted through its trimmed text,
                // so " 12 " becomes 12, and non-numeric text raises a FormatException.
                langIds[i] = Convert.ToInt32(IDArray[i].ToString().Trim());
            }
            return langIds;
        }

        #region Design Time

        /// <summary>
        /// Returns an array of all of the supplied language in string names.
        /// </summary>
        [Browsable(false)]
        public string[] LangaugeTitleList
        {
            get
            {
                try
                {
                    bool script = RunTime;
                    return GetLanguageNameAry();
                }
                catch
                {
                    return GetLanguageNameAry();
                }
            }
        }
        /// <summary>
        /// Returns an array of all of the supplied language ids.
        /// </summary>
        [Browsable(false)]
        public int[] LangaugeIdList
        {
            get
            {
                try
                {
                    bool script = RunTime;
                    return GetLanguageIDsAry();
                }
                catch
                {
                    return GetLanguageIDsAry();
                }
            }
        }
        /// <summary>
        /// Returns the id of the current site language.
        /// </summary>
        [
        Browsable(false)
        ]
        public int CurrentLanguageID
        {
            get
            {
                try
                {
                    bool script = RunTime;
                    return _SiteLanguageID;
                }
                catch
                {
                    return _SiteLanguageID;
                }
            }
        }
        /// <summary>
        /// Returns the current name of the language.
        /// </summary>
        [
        Browsable(false)
        ]
        public string CurrentLanguage
        {
            get
            {
                return GetLanguage(_SiteLanguageID);
            }
        }
        /// <summary>
        /// Returns true if there is more than one language enabled for the site.
        /// </summary>
        [
        Browsable(false)
        ]
        public bool MultiLanguageEnabled
        {
            get
            {
                return _MultiLanguageEnabled;
            }
        }
        protected override void OnLoad(EventArgs e)
        {
            LanguageLogic();
            base.OnLoad(e);
        }
        /// <summary>
        /// Returns the supplied default language assuming that multiple languages are
        /// enabled for the site.
        /// </summary>
        [Browsable(false)]
        public string DefaultLanguage
        {
            get { return GetLanguage(_DefualtLanguageID); }
        }
        /// <summary>
        /// This property is returned true when the language is set to anything other than
        /// the default.
        /// </summary>
        [
        Browsable(false)
        ]
        public bool OverrideDefault
        {
            get
            {
                // Only the exact name "Default" yields false. Every other name, including the
                // initial "English", yields true, which makes LanguageLogic call Fill.
                if (_SiteLanguage == "Default")
                    return false;
                else
                    return true;
            }
        }
        /// <summary>
        /// Returns the supplied default language id.
        /// </summary>
        [Browsable(false)]
        public int DefaultLanguageID
        {
            get { return _DefualtLanguageID; }
        }
        /// <summary>
        /// Sets the site language of the site.
        /// Runs through the IsValid function to verify that
        /// the language is an active language in the system.
        /// </summary>
        [Bindable(true)
        , Category("Jallavik")
        , Description("Sets the site language of the site. Runs through the IsValid function to verify that the language is an active language in the system.")
        ]
        public int SiteLanguageID
        {
            get
            {
                return _SiteLanguageID;
            }
            set
            {
                // Unknown or unchanged ids are ignored. An accepted id also updates the name,
                // keeping the two fields in step.
                if (IsValid(value) && value != _SiteLanguageID)
                {
                    _SiteLanguageID = value;
                    _SiteLanguage = GetLanguage(value);
                }
            }
        }
        /// <summary>
        /// Sets the site language of the site.
        /// Runs through the IsValid function to verify that
        /// the language is an active language in the system.
        /// </summary>
        [Bindable(true)
        , Category("Jallavik")
        , Description("Sets the site language of the site. Runs through the IsValid function to verify that the language is an active language in the system.")
        , TypeConverter(typeof(LanguageTypeConverter))
        ]
        public string SiteLanguage
        {
            get
            {
                return _SiteLanguage;
            }
            set
            {
                // Unknown or unchanged names are ignored. An accepted name also updates the id
                // through GetLanguageID.
                if (IsValid(value) && _SiteLanguage != value)
                {
                    _SiteLanguage = value;
                    _SiteLanguageID = GetLanguageID(value);
                }
            }
        }
        private String ReloadString()
        {
            return ConfigurationManager.AppSettings["ek_sitePath"].ToString() + ConfigurationManager.AppSettings["ek_appPath"].ToString() + "sitelanguage.aspx?LangType=" + this.GetLanguageID(this.SiteLanguage);
        }
        public bool IsValid(int LanguageID)
        {
            // IDArray holds whatever the source returned (strings at design time, possibly boxed
            // ints at run time), so the ids are compared as the ints GetLanguageIDsAry makes.
            return Array.IndexOf(GetLanguageIDsAry(), LanguageID) >= 0;
        }
        public bool IsValid(string Language)
        {
            // ArrayList.Contains compares with Equals, so the match is exact and case-sensitive,
            // and nothing is trimmed. " English" is rejected even though GetLanguageID would
            // compare trimmed text.
            return NameArray.Contains(Language);
        }

        #endregion
        protected override void RenderContents(HtmlTextWriter writer)
        {
            // At design time a text marker is written first. LanguageLogic still runs afterwards,
            // and any exception it throws is caught so rendering continues.
            if (DesignTime)
            {
                writer.Write("LanguageAPI[Current=" + this.SiteLanguage + "]");
            }
            try
            {
                LanguageLogic();
            }
            catch
            {
            }
            base.RenderContents(writer);
        }

        /// <summary>
        /// Returns the id of the language by supplying the name.
        /// </summary>
        /// <param name="Language"></param>
        /// <returns>LanguageID</returns>
        public int GetLanguageID(string Language)
        {
            // The search does not stop at the first match, so with duplicate names the last one
            // wins. For names [A, B, A] with ids [1, 2, 3], GetLanguageID("A") returns 3.
            int retInt = 0;
            if (IsValid(Language))
            {
                for (int i = 0; i < NameArray.Count; i++)
                {
                    if (NameArray[i].ToString().Trim() == Language.Trim())
                    {
                        retInt = Convert.ToInt32(IDArray[i]);
                    }
                }
            }
            else
            {
                EkException.ThrowException(new System.Exception("Invalid default language or default language is disabled from settings"));
            }
            return retInt;
        }
        /// <summary>
        /// Returns the name of the language by identifier.
        /// </summary>
        /// <param name="LanguageID"></param>
        /// <returns>Language</returns>
        public string GetLanguage(int LanguageID)
        {
            // The last matching id wins here too, with the name taken from the same index of
            // NameArray.
            string retString = string.Empty;
            if (IsValid(LanguageID))
            {
                for (int i = 0; i < IDArray.Count; i++)
                {
                    if (Convert.ToInt32(IDArray[i]) == LanguageID)
                    {
                        retString = NameArray[i].ToString();
                    }
                }
            }
            else
            {
                EkException.ThrowException(new System.Exception("Invalid default language or default language is disabled from settings"));
            }
            return retString;
        }
        protected virtual void LanguageLogic()
        {
            if (OverrideDefault)
            {
                this.Fill();
            }
        }
        #region Fill (Runtime)
        public virtual void Fill()
        {
            // Dirty is cleared before the checks, so it ends up false even when no work is done,
            // for example at design time or during a callback.
            Dirty = false;
            if (RunTime && !this.Page.IsCallback)
            {
                int siteLang = _SiteLanguageID;
                siteLang.ToString();
                Connection.api.GetCookieValue("SiteLanguage");
                // The cookie is compared with the current id as text. The redirect happens only
                // when they differ and the request has no rdr parameter. That parameter marks a
                // request produced by this redirect, which prevents a loop.
                if (Connection.api.GetCookieValue("SiteLanguage") != siteLang.ToString() && this.Page.Request.QueryString["rdr"] == null)
                {
                    new CmsConnection().api.ContentLanguage = siteLang;
                    new CmsConnection().api.SetCookieValue("SiteLanguage", siteLang.ToString());
                    // For QUERY_STRING "id=5" and siteLang 3, this builds
                    // "id=5&rdr=true&LangType=3". The lower-case search finds "langtype" anywhere
                    // in the query, including inside values, and in that case no LangType is
                    // appended.
                    string getstr = this.Page.Request.ServerVariables["QUERY_STRING"];
                    if (getstr.Length > 0)
                    {
                        getstr += "&";
                    }
                    getstr += "rdr=true";
                    if (getstr.ToLower().IndexOf("langtype") == -1)
                    {
                        getstr += "&LangType=" + siteLang;
                    }
                    // Passing false leaves the response running, so page processing continues
                    // after the redirect is set.
                    this.Page.Response.Redirect(this.Page.Request.ServerVariables["SCRIPT_NAME"] + "?" + getstr, false);
                }
            }
        }
        #endregion
        #region RunTime/DesignTime
        /// <summary>
        /// True when running in RunTime
        /// </summary>
        protected bool RunTime
        {
            get
            {
                // RunTime and DesignTime are exact complements: both read only whether
                // HttpContext.Current is null.
                return HttpContext.Current != null;
            }
        }
        /// <summary>
        /// True when running in DesignTime
        /// </summary>
        protected bool DesignTime
        {
            get
            {
                return HttpContext.Current == null;
            }
        }
        #endregion RunTime/DesignTime
    }

    #region Internal Classes
    /// <summary>
    /// Supplies the language names shown as standard values for SiteLanguage in the property grid.
    /// The list is built only when ConfigurationManager.AppSettings has no entries; otherwise
    /// StdVals stays null, and GetStandardValues returns null.
    /// </summary>
    internal class LanguageTypeConverter : DynamicParameterTypeConverter
    {
        StandardValuesCollection StdVals;
        ArrayList NameArray = new ArrayList();
        public LanguageTypeConverter()
            : base()
        {
            if (ConfigurationManager.AppSettings.Count == 0)
            {
                // As in LanguageFill, each child of the first node provides a Name attribute.
                XmlDocument myNodeList = new CmsConnection().GetLanguageList();
                foreach (XmlNode curNode in myNodeList.FirstChild)
                {
                    NameArray.Add(curNode.Attributes["Name"].Value);
                }
                int count = NameArray.Count;
                string[] StdList = new string[count + 1];
                for (int i = 0; i < count; i++)
                {
                    StdList[i] = NameArray[i].ToString();
                }
                StdVals = new StandardValuesCollection(StdList);
            }
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return StdVals;
        }

    }
    #endregion Internal Classes

}
