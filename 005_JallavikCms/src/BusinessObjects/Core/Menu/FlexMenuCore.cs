/*
 * Turns a CMS menu tree into rendered menu markup. The tree is fetched through EkContent and
 * written as an XML document with an Info header and nested Item/Menu elements. Items matching the
 * current request are marked selected, levels outside the configured start level and depth are
 * pruned, and the result goes through the loaded XSLT. Property setters drive a chain of dirty
 * flags (menu data, raw XML, processed XML, result string), so each stage reruns only when one of
 * its inputs changed. GetFlexMenu renders a whole menu and GetMenuFragment one branch; both share
 * GetMenuMarkup and its ASP.NET cache lookup.
 */
using System;
using System.Configuration;
using System.Text;
using System.Web;
using Microsoft.VisualBasic;
using System.Collections.Specialized;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml;
using System.Security;
using System.ComponentModel;
using System.Diagnostics;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.BusinessObjects.Core.Menu
{
    internal class FlexMenuCore
    {
        /// <summary>
        /// Holds the most recent transform output; GetTransformedMenu returns this unchanged while
        /// the result-string stage is clean, so it must persist between calls on the same instance.
        /// </summary>
        private string m_text = "";
        /// <summary>
        /// Menu tree returned by the content layer, reused by BuildMenuXml while the menu-data
        /// stage is clean; a cached copy whose Item.ID differs from the current menu id is
        /// discarded before use.
        /// </summary>
        private MenuDataResult m_menuData = null;
        private bool m_enableSmartOpen = true;
        private bool m_enableSmartSelect = true;
        private bool m_autoCollapseBranches = true;
        private bool m_startCollapsed = true;
        private bool m_enableMouseOverPopUp = false;
        /// <summary>
        /// Link-path matching gates three selection fallbacks in ProcessMenuSelection: item
        /// quick-link equality, Menu link equality (PathAndQuery, then RawUrl) and the LinkIt-style
        /// link lookup; template matching gates only the template association step.
        /// </summary>
        private bool m_enableSubmenuLinkPathMatching = true;
        private bool m_enableSubmenuTemplateMatching = true;

        /// <summary>
        /// Level at which rendering begins: 0 keeps the top-level items, 1 (the default) drops them
        /// and promotes the items one level down, and values above 1 also make GetFlexMenu flag the
        /// output as a fragment.
        /// </summary>
        private int m_startLevel = 1;
        /// <summary>
        /// Zero means no depth limit: FilterMenuXml only prunes deeper levels when this is
        /// positive, and GetFlexMenu may force it to 1 or back to 0 before rendering.
        /// </summary>
        private int m_menuDepth = 0;

        private long m_MenuId = 0;
        /// <summary>
        /// When non-zero, FindStartMenu roots the generated XML at the submenu whose ItemID equals
        /// this value instead of at the whole menu.
        /// </summary>
        private long m_startMenuId = 0;
        /// <summary>
        /// Scratch value used while BuildMenuXmlHelper writes the tree; it is updated only when a
        /// submenu item is met, so each generated id string carries the id of the most recently
        /// visited submenu.
        /// </summary>
        private long m_SubmenuId = 0;

        private string m_masterControlId = "";
        private string m_ServerControlId = "";
        /// <summary>
        /// Hex form of ControlID produced by GenerateStdHashCode, or a caller-supplied value via
        /// ControlHashCode; it prefixes every MenuIdString and ItemIdString and appears in all XML
        /// cache keys.
        /// </summary>
        private string m_ServerControlIdHashCode = "";
        private string m_wrappingClassName = "";
        /// <summary>
        /// Non-empty only when MasterControlId is set; FilterMenuXml treats a length above 1 as the
        /// sign that this control follows a master.
        /// </summary>
        private string m_masterControlIdHashCode = "";

        /// <summary>
        /// Untouched XML as built from the menu data (or read from cache); ProcessXml always works
        /// on a fresh copy so this stays reusable across selections.
        /// </summary>
        private System.Xml.XmlDocument m_rawXmlDoc = null;
        /// <summary>
        /// Processed copy: selection flags set, levels pruned, and exposed through XmlDoc to
        /// PreProcessXml handlers before the transform.
        /// </summary>
        private System.Xml.XmlDocument m_xmlDoc = null;
        /// <summary>
        /// Starts as an empty document, so GetTransformedMenu falls back to emitting the raw XML
        /// until a stylesheet is loaded through DisplayXslt or XsltDoc.
        /// </summary>
        private System.Xml.XmlDocument m_xsltDoc = new XmlDocument();

        private string m_displayXslt = "";
        private string m_stylesheet = "";

        /// <summary>
        /// Written into Info/MenuFragment; set by StartLevel above 1, by a StartMenuId search and
        /// by GetMenuFragment, and nothing in this class clears it once set.
        /// </summary>
        private bool m_menuFragment = false;
        private bool m_ajaxEnabled = false;

        /// <summary>
        /// Cache lifetime in seconds; GetCache reads only when it is positive, while PutCache also
        /// stores at zero, which makes the entry expire at once.
        /// </summary>
        private double m_cacheInterval = 600;
        private bool m_CacheWhenAuthenticated = true;
        private int m_languageId = 1033;

        /// <summary>
        /// The four flags form a cascade: marking a stage dirty marks every later one (menuData,
        /// rawXml, processedXml, resultString), so no stage can reuse output built from stale
        /// input.
        /// </summary>
        private bool m_isDirty_menuData = true;
        private bool m_isDirty_rawXml = true;
        private bool m_isDirty_processedXml = true;
        private bool m_isDirty_resultString = true;

        private bool m_includeCssHardLink = true;
        private bool m_includeJavascriptHardLink = true;

        /// <summary>
        /// Filled only by GetMenuFragment; ProcessMenuSelection uses these ids to select the
        /// requested branch when the URL carries no ekfxmensel parameter.
        /// </summary>
        private bool m_webSrvCall_menuFragSelected = false;
        private long m_webSrvCall_menuFragId = 0;
        private long m_webSrvCall_submenuFragId = 0;

        /// <summary>
        /// Derived from MasterControlId: true whenever a master id is set; it chooses the slave
        /// filtering path and the slave Info values in ProcessMenuSelection.
        /// </summary>
        private bool m_isSlaveControl = false;

        private bool m_SuppressAddEdit = true;

        private bool m_useAliasRealId = false;

        private bool m_logInfo = false;

        /// <summary>
        /// When true, GetMenuMarkup rebuilds and processes the XML even on a markup cache hit, so
        /// handlers still get an XmlDoc to inspect.
        /// </summary>
        private bool m_XmlRequired = false;

        /// <summary>
        /// Set by the node-change handlers hooked in HookXmlDocMonitor; once true, GetMenuMarkup
        /// transforms afresh and stops storing the markup in the cache.
        /// </summary>
        private bool m_XmlChangedByCustomCode = false;

        private const string m_applicationCachePrefix = "JallavikFlexMenu";
        /// <summary>
        /// Lazily filled by the RequestInformation getter; a value assigned through the setter
        /// replaces the one from the object factory.
        /// </summary>
        private EkRequestInformation _requestInformation;
        private EkContent _EkContentRef;

        /// <summary>
        /// Raised by GetMenuMarkup after selection and pruning, with XmlDoc holding the processed
        /// document; edits made by a handler are detected and keep the resulting markup out of the
        /// cache.
        /// </summary>
        public event PreProcessXmlEventHandler PreProcessXml;
        public delegate void PreProcessXmlEventHandler(object sender, System.EventArgs e);

        public delegate void PostProcessXmlEventHandler(object sender, System.EventArgs e);

        public long MenuId
        {
            set
            {
                // Comparing first keeps the cached menu data and XML when the same id is assigned
                // again; a real change dirties every stage through SetDirty_menuData.
                if (value != GetMenuId())
                {
                    SetMenuId(value);
                    SetDirty_menuData();
                }
            }
            get
            {
                return GetMenuId();
            }
        }

        /// <summary>
        /// Makes a short identifier from the string hash: the hash is formatted as lowercase hex,
        /// left-padded with zeros to 8 digits and prefixed with 'e'. For a hash of 0x1A2B the
        /// result is "e00001a2b"; a negative hash already gives 8 hex digits, so no padding is
        /// added. An empty id yields "".
        /// </summary>
        private string GenerateStdHashCode(string id)
        {
            string hc = "";
            string hc3 = "";
            string zeros = "00000000";
            if (id.Length > 0)
            {
                hc = System.Convert.ToString(id.GetHashCode(), 16);
                hc3 = "e" + zeros.Substring(0, 8 - hc.Length) + hc;
            }
            return hc3;
        }

        public string ControlID
        {
            set
            {
                if (!string.Equals(value, m_ServerControlId))
                {
                    // The hash is recomputed whenever the id changes, and it flows into id strings
                    // and cache keys, so a new id must dirty the raw XML.
                    m_ServerControlId = value;
                    if (m_ServerControlId.Length > 0)
                    {
                        m_ServerControlIdHashCode = GenerateStdHashCode(m_ServerControlId);
                    }
                    else
                    {
                        m_ServerControlIdHashCode = "";
                    }
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_ServerControlId;
            }
        }

        public string ControlHashCode
        {
            set
            {
                if (!string.Equals(value, m_ServerControlIdHashCode))
                {
                    m_ServerControlIdHashCode = value;
                    // Ensures the caller's hash carries the same leading 'e' that
                    // GenerateStdHashCode produces, so "1a2b" becomes "e1a2b" and ids parsed back
                    // from ekfxmensel match the generated ones.
                    if ((m_ServerControlIdHashCode.Length > 0) && (!m_ServerControlIdHashCode.StartsWith("e")))
                    {
                        m_ServerControlIdHashCode = "e" + m_ServerControlIdHashCode;
                    }
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_ServerControlIdHashCode;
            }
        }

        /// <summary>
        /// This and the similar option setters below mark the raw XML dirty only on a real change;
        /// each option is written into the Info block, so a changed value needs a rebuild before
        /// the next render.
        /// </summary>
        public bool EnableSmartOpen
        {
            set
            {
                if (value != m_enableSmartOpen)
                {
                    m_enableSmartOpen = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_enableSmartOpen;
            }
        }

        public bool EnableSmartSelect
        {
            set
            {
                if (value != m_enableSmartSelect)
                {
                    m_enableSmartSelect = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_enableSmartSelect;
            }
        }

        public bool AutoCollapseBranches
        {
            set
            {
                if (value != m_autoCollapseBranches)
                {
                    m_autoCollapseBranches = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_autoCollapseBranches;
            }
        }

        public bool StartCollapsed
        {
            set
            {
                if (value != m_startCollapsed)
                {
                    m_startCollapsed = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_startCollapsed;
            }
        }

        public bool EnableMouseOverPopUp
        {
            set
            {
                if (value != m_enableMouseOverPopUp)
                {
                    m_enableMouseOverPopUp = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_enableMouseOverPopUp;
            }
        }

        public bool EnableSubmenuLinkPathMatching
        {
            set
            {
                if (value != m_enableSubmenuLinkPathMatching)
                {
                    m_enableSubmenuLinkPathMatching = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_enableSubmenuLinkPathMatching;
            }
        }

        public bool EnableSubmenuTemplateMatching
        {
            set
            {
                if (value != m_enableSubmenuTemplateMatching)
                {
                    m_enableSubmenuTemplateMatching = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_enableSubmenuTemplateMatching;
            }
        }

        /// <summary>
        /// A change here alters both the Info block and which levels FilterMenuXml keeps, so the
        /// raw XML is dirtied; StartMenuId also sets this to 0 when given a positive id.
        /// </summary>
        public int StartLevel
        {
            set
            {
                if (value != m_startLevel)
                {
                    m_startLevel = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_startLevel;
            }
        }

        /// <summary>
        /// GetFlexMenu adjusts this value itself (for Ajax, disabled script or StartCollapsed), and
        /// those adjustments go through this setter and can dirty the XML.
        /// </summary>
        public int MenuDepth
        {
            set
            {
                if (value != m_menuDepth)
                {
                    m_menuDepth = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_menuDepth;
            }
        }

        public string DisplayXslt
        {
            set
            {
                if (!string.Equals(value, m_displayXslt))
                {
                    m_displayXslt = value;
                    SetDirty_rawXml();
                    // The stylesheet is loaded at assignment time, not at render time; an empty
                    // path leaves m_xsltDoc with whatever it held before, and a load failure is
                    // only logged, so rendering still proceeds.
                    if (m_displayXslt.Length > 0)
                    {
                        try
                        {
                            m_xsltDoc.Load(ValidateXsltPath(m_displayXslt));
                        }
                        catch (System.Exception exc)
                        {
                            EkException.LogException(exc, EventLogEntryType.Error);
                        }
                    }
                }
            }
            get
            {
                return m_displayXslt;
            }
        }

        public System.Xml.XmlDocument XmlDoc
        {
            set
            {
                // Accepting a caller-built document marks the processed stage clean, so ProcessXml
                // will not overwrite it, and marks the result dirty, so the next render transforms
                // it.
                m_xmlDoc = value;
                SetClean_processedXml();
                SetDirty_resultString();
            }
            get
            {
                return m_xmlDoc;
            }
        }

        public System.Xml.XmlDocument XsltDoc
        {
            set
            {
                // react here to the new value assigned to the property
                m_xsltDoc = value;
                // Clearing the path after storing the document is safe because the DisplayXslt
                // setter loads nothing for an empty path, so the assigned document is kept.
                this.DisplayXslt = "";
                SetDirty_rawXml();
            }
            get
            {
                return m_xsltDoc;
            }
        }

        public string MasterControlId
        {
            set
            {
                if (!string.Equals(value, m_masterControlId))
                {
                    m_masterControlId = value;
                    // A non-empty master id turns this control into a slave: its hash goes into
                    // the Info block and FilterMenuXml then uses the master-aware start level
                    // rules.
                    if (m_masterControlId.Length > 0)
                    {
                        m_masterControlIdHashCode = GenerateStdHashCode(m_masterControlId);
                        m_isSlaveControl = true;
                    }
                    else
                    {
                        m_masterControlIdHashCode = "";
                        m_isSlaveControl = false;
                    }
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_masterControlId;
            }
        }

        public string Stylesheet
        {
            set
            {
                if (!string.Equals(value, m_stylesheet))
                {
                    m_stylesheet = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_stylesheet;
            }
        }

        public bool EnableAjax
        {
            set
            {
                if (value != m_ajaxEnabled)
                {
                    m_ajaxEnabled = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_ajaxEnabled;
            }
        }

        /// <summary>
        /// Stored without dirtying anything; it is read by GetCache, PutCache, GetEcmMenu and the
        /// XML, and a changed value only affects later cache calls and newly built XML.
        /// </summary>
        public double CacheInterval
        {
            set
            {
                m_cacheInterval = value;
            }
            get
            {
                return m_cacheInterval;
            }
        }

        public bool CacheWhenAuthenticated
        {
            set
            {
                m_CacheWhenAuthenticated = value;
            }
            get
            {
                return m_CacheWhenAuthenticated;
            }
        }

        /// <summary>
        /// The language id goes into every cache key and is copied into
        /// RequestInformation.ContentLanguage before menu data is fetched, so a change must rebuild
        /// the XML.
        /// </summary>
        public int LanguageID
        {
            set
            {
                if (value != m_languageId)
                {
                    m_languageId = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_languageId;
            }
        }

        public bool IsDirty
        {
            get
            {
                // True when any stage still needs work; because dirtying cascades forward, a clean
                // result string alone does not prove the earlier stages are clean.
                return (IsDirty_menuData() || IsDirty_rawXml() || IsDirty_processedXml() || IsDirty_resultString());
            }
        }

        public bool UseCssHardLink
        {
            set
            {
                if (value != m_includeCssHardLink)
                {
                    m_includeCssHardLink = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_includeCssHardLink;
            }
        }

        public bool UseJavascriptHardLink
        {
            set
            {
                if (value != m_includeJavascriptHardLink)
                {
                    m_includeJavascriptHardLink = value;
                    SetDirty_rawXml();
                }
            }
            get
            {
                return m_includeJavascriptHardLink;
            }
        }

        /// <summary>
        /// Passed straight to the content call in GetEcmMenu; it does not dirty the menu data, so a
        /// new value takes effect only on the next fetch.
        /// </summary>
        public bool SuppressAddEdit
        {
            set
            {
                m_SuppressAddEdit = value;
            }
            get
            {
                return m_SuppressAddEdit;
            }
        }

        // Used to indicate to navigation subsystem to match menu button item to
        // content's real id or an alias id.
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]

        public bool UseAliasRealId
        {
            set
            {
                m_useAliasRealId = value;
            }
            get
            {
                return m_useAliasRealId;
            }
        }

        public bool LogInfo
        {
            set
            {
                m_logInfo = value;
            }
            get
            {
                return m_logInfo;
            }
        }

        /// <summary>
        /// Forces the XML pipeline to run even when markup is cached; see GetMenuMarkup.
        /// </summary>
        public bool XmlRequired
        {
            set
            {
                m_XmlRequired = value;
            }
            get
            {
                return m_XmlRequired;
            }
        }

        public long StartMenuId
        {
            set
            {
                // Only a positive id changes StartLevel to 0, keeping the start submenu's own
                // items; zero or negative values leave StartLevel alone, and this setter does not
                // dirty the XML by itself.
                m_startMenuId = value;
                if (value > 0)
                {
                    StartLevel = 0;
                }
            }
            get
            {
                return m_startMenuId;
            }
        }

        protected EkRequestInformation RequestInformation
        {
            get
            {
                // Created on first use from the object factory and then kept for the life of this
                // instance, so every later read sees the same request information, including the
                // ContentLanguage set by GetEcmMenu.
                if (_requestInformation == null)
                    _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                
                return _requestInformation;

            }
            set
            {
                _requestInformation = value;
            }
        }

        protected EkContent EkContentRef
        {
            get
            {
                // Created on first use around RequestInformation, so a replacement request object
                // must be assigned before this is first read to reach it.
                return _EkContentRef ?? (_EkContentRef = new EkContent(this.RequestInformation));
            }
            set
            {
                _EkContentRef = value;
            }
        }

        /// <summary>
        /// Normalizes the depth settings, then renders the whole menu through GetMenuMarkup under a
        /// key built from the request URL and the XML key. Any exception is logged and an empty
        /// string is returned.
        /// </summary>
        public string GetFlexMenu()
        {
            string flexMenu = "";
            try
            {
                // Must revert to original menu layout in the following cases:
                // - Ajax control without setting the depth.
                // - Client-side scripting is disabled.
                // - User does not desire collapsing menus.
                if (EnableAjax == true && (MenuDepth == 0)) MenuDepth = 1;
                // With a depth set, a disabled-script request (ekfxmen_noscript=1) or
                // StartCollapsed=false sets the depth back to 0, so the full tree is rendered;
                // Ajax with no depth first gets a depth of 1.
                if (MenuDepth > 0)
                {
                    if (IsClientScriptDisabled()) MenuDepth = 0;
                    if (StartCollapsed == false) MenuDepth = 0;
                }

                // Any start level past 1 means the root is not part of the output, so the Info
                // block reports a fragment.
                if (1 < StartLevel)
                {
                    m_menuFragment = true;
                }

                flexMenu = GetMenuMarkup(GetMarkupCacheId());

            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }

            return flexMenu;
        }

        public string GetMenuFragment(long menuId, long submenuId, string ctrlHashCode, string dspXslt)
        {
            return this.GetMenuFragment(menuId, submenuId, ctrlHashCode, dspXslt, 0, true);
        }

        public string GetMenuFragment(long menuId, long submenuId, string ctrlHashCode, string dspXslt, int depth)
        {
            return this.GetMenuFragment(menuId, submenuId, ctrlHashCode, dspXslt, depth, true);
        }

        /// <summary>
        /// Renders one branch for a web service style request: the ids, hash and stylesheet come
        /// from the caller, the branch id drives selection in ProcessMenuSelection, and the output
        /// is cut to the branch and depth in GetMenuMarkup. Errors are logged and give an empty
        /// string.
        /// </summary>
        public string GetMenuFragment(long menuId, long submenuId, string ctrlHashCode, string dspXslt, int depth, bool menuSelected)
        {
            string menuFragment = "";
            string cacheId = null;

            try
            {
                // Initialization
                SetMenuId(menuId);
                ControlHashCode = ctrlHashCode;
                DisplayXslt = dspXslt;

                m_menuFragment = true;
                m_webSrvCall_menuFragSelected = true;
                m_webSrvCall_menuFragId = menuId;
                m_webSrvCall_submenuFragId = submenuId;

                // The fragment key combines the URL with every argument plus language and user, so
                // each branch, depth and user has its own cached markup.
                cacheId = GetMarkupFragmentCacheId(menuId, submenuId, ctrlHashCode, dspXslt, depth, menuSelected);

                menuFragment = this.GetMenuMarkup(cacheId, true, submenuId, depth);

            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }

            return menuFragment;
        }

        protected string GetMenuMarkup(string markupCacheId)
        {
            return GetMenuMarkup(markupCacheId, false, 0, 0);
        }

        protected string GetMenuMarkup(string markupCacheId, bool fragment)
        {
            return GetMenuMarkup(markupCacheId, fragment, 0, 0);
        }

        protected string GetMenuMarkup(string markupCacheId, bool fragment, long submenuId)
        {
            return GetMenuMarkup(markupCacheId, fragment, submenuId, 0);
        }

        /// <summary>
        /// First tries the cached markup. On a miss, or when XmlRequired is set, it builds and
        /// processes the XML, prunes it to the fragment when asked, exposes it to PreProcessXml,
        /// and transforms only if no markup was cached or a handler changed the document. Errors
        /// are logged and whatever markup was obtained is returned.
        /// </summary>
        protected string GetMenuMarkup(string markupCacheId, bool fragment, long submenuId, int depth)
        {
            string menuMarkup = "";
            int desiredMenuLevel = 0;

            try
            {
                menuMarkup = (string)GetCache(markupCacheId);

                // A cache hit normally skips the whole XML pipeline; XmlRequired overrides that so
                // the document is still built for handlers, while the cached markup is kept unless
                // a handler edits the XML.
                if (this.XmlRequired || string.IsNullOrEmpty(menuMarkup))
                {
                    // The order matters: BuildMenuXml fills m_rawXmlDoc, which ProcessXml copies,
                    // and the fragment pruning below works on the processed copy.
                    BuildMenuXml();

                    ProcessXml();

                    if (fragment)
                    {
                        // A positive submenu id keeps only that branch under the root; zero keeps
                        // the whole tree.
                        if (submenuId > 0)
                        {
                            RemoveAllButSpecifiedBranchXml(submenuId);
                        }
                        // The branch's current MenuLevel plus the requested depth gives the
                        // deepest level to keep. For a branch at level 1 and depth 1 this gives 2;
                        // with includeRoot false, items at level 3 are then removed.
                        desiredMenuLevel = GetXmlMenuLevel(submenuId) + depth;
                        RemoveAllDeeperLevelsXml(desiredMenuLevel, false);
                    }

                    // Hooked only after the class has finished editing the document, so only edits
                    // made by PreProcessXml handlers (or later) flip m_XmlChangedByCustomCode.
                    HookXmlDocMonitor();

                    if (PreProcessXml != null) PreProcessXml(this, new System.EventArgs());

                    if ((string.IsNullOrEmpty(menuMarkup)) || (m_XmlChangedByCustomCode))
                    {
                        menuMarkup = GetTransformedMenu();

                        // Output shaped by custom handler code is specific to this render, so it
                        // is never stored in the cache.
                        if (m_XmlChangedByCustomCode == false)
                        {
                            PutCache(markupCacheId, menuMarkup);
                        }
                    }
                }

                // Marked clean even when the markup came straight from the cache, since no result
                // is pending from this request.
                SetClean_resultString();
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }

            return menuMarkup;
        }

        /// <summary>
        /// Wraps one menu tree in the shared Result type: Count is 1 when a tree was returned and 0
        /// otherwise, with ErrorMessage set on failure.
        /// </summary>
        public class MenuDataResult : Result
        {
            public Jallavik.Cms.Common.MenuData Item;
        }

        public string GetDisplayString()
        {
            string displayString = "";
            // DesignTime is true when no app settings are present; then a placeholder naming the
            // menu id is shown instead of querying the content layer.
            if (DesignTime())
            {
                displayString = "FlexMenu [ID=" + GetMenuId() + "]";
            }
            else
            {
                displayString = GetFlexMenu();
            }
            return displayString;
        }

        /// <summary>
        /// Fetches the menu tree for the current language, passing preview mode, SuppressAddEdit
        /// and this instance's CacheInterval to the content call. It never returns null: on an
        /// exception it returns a fresh result with Count 0 and the exception message. The
        /// cache-hit flag filled by the call is not used here.
        /// </summary>
        public MenuDataResult GetEcmMenu(long MenuID)
        {
            MenuDataResult result = null;

            try
            {
                result = new MenuDataResult();

                // Writes the control's language into the shared request information, which also
                // affects any later use of RequestInformation through this instance.
                RequestInformation.ContentLanguage = LanguageID;

                var cacheHit = false;
                result.Item = EkContentRef.GetNextGenMenuDSByID(MenuID,
                    RequestInformation.PreviewMode,
                    SuppressAddEdit, CacheInterval, ref cacheHit);

                if (result.Item == null)
                {
                    result.Count = 0;
                }
                else
                {
                    result.Count = 1;
                }


            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
                result = new MenuDataResult();
                result.Count = 0;
                result.ErrorMessage = exc.Message;
            }

            return result;
        }

        /// <summary>
        /// Same as the overload above, except the cache interval comes from the parameter, which
        /// hides the CacheInterval property inside this method; BuildMenuXml uses this overload.
        /// </summary>
        public MenuDataResult GetEcmMenu(long MenuID, double CacheInterval)
        {
            MenuDataResult result = null;

            try
            {
                result = new MenuDataResult();

                RequestInformation.ContentLanguage = LanguageID;
                var cacheHit = false;
                result.Item = EkContentRef.GetNextGenMenuDSByID(MenuID,
                    RequestInformation.PreviewMode,
                    SuppressAddEdit, CacheInterval, ref cacheHit);

                if (result.Item == null)
                {
                    result.Count = 0;
                }
                else
                {
                    result.Count = 1;
                }

            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
                result = new MenuDataResult();
                result.Count = 0;
                result.ErrorMessage = exc.Message;
            }
            return result;
        }

        /// <summary>
        /// Dirties only the processed XML and the result string, so the next render reselects and
        /// re-transforms without rebuilding the raw XML or refetching menu data.
        /// </summary>
        public void SetDirty()
        {
            SetDirty_processedXml();
        }

        /// <summary>
        /// Turns a path into a site-absolute one. "/x.css" is kept; "~/css/a.css" with application
        /// path "/app" becomes "/app/css/a.css", and with "/" the doubled slash is collapsed to
        /// "/css/a.css"; "menu.xsl" requested from "/dir/page.aspx" becomes "/dir/menu.xsl". Empty
        /// input gives "", and without a valid HTTP context the paths used are empty.
        /// </summary>
        public string FixRelativePath(string fileName)
        {
            string retFileName = "";
            string path = Jallavik.Cms.Common.EkFunctions.IsContextValid() ? HttpContext.Current.Request.FilePath : "";
            string appPath = "";

            if (fileName.Length > 0)
            {
                if (fileName.StartsWith("/"))
                {
                    retFileName = fileName;
                }
                else if (fileName.StartsWith("~"))
                {
                    appPath = Jallavik.Cms.Common.EkFunctions.IsContextValid() ? HttpContext.Current.Request.ApplicationPath : "";

                    // A slash is added only when the file name does not supply one after the
                    // tilde, so "~css" under "/app" becomes "/app/css".
                    if (!appPath.EndsWith("/") && !fileName.StartsWith("~/"))
                    {
                        appPath += "/";
                    }
                    // The collapse applies to the whole string, so any other "//" in the file name
                    // is reduced as well.
                    retFileName = fileName.Replace("~", appPath).Replace(@"//", @"/");
                }
                else
                {
                    // The request path is cut back to its folder: everything after the last slash
                    // (the page name) is dropped, and a path with no slash at all gets one
                    // appended.
                    if (!path.EndsWith("/"))
                    {
                        if (path.Contains("/"))
                        {
                            path = path.Substring(0, path.LastIndexOf("/") + 1);
                        }
                        else
                        {
                            path += "/";
                        }
                    }
                    retFileName = path + fileName;
                }
            }
            return retFileName;
        }

        /// <summary>
        /// Treats an empty app settings collection as the designer; RunTime, GetDisplayString and
        /// ValidateXsltPath all depend on this test.
        /// </summary>
        private bool DesignTime()
        {
            return (ConfigurationManager.AppSettings.Count == 0);
        }

        /// <summary>
        /// Runs only when the processed stage is dirty: it copies the raw XML, marks selections and
        /// then filters levels. Selection must come first because it relies on the original
        /// ItemLevel and MenuLevel values that filtering rewrites.
        /// </summary>
        private void ProcessXml()
        {
            if (IsDirty_processedXml())
            {
                m_xmlDoc = null;
                m_xmlDoc = new System.Xml.XmlDocument();
                // Reloading from the raw XML string gives an independent document, so selection
                // and pruning never alter m_rawXmlDoc.
                m_xmlDoc.LoadXml(m_rawXmlDoc.OuterXml);

                ProcessMenuSelection();
                if (m_isSlaveControl)
                {
                    FilterMenuXmlForSlave();
                }
                else
                {
                    FilterMenuXml();
                }

                // This also clears the dirty flag that SetInfoXmlValue raised during selection;
                // the result string stays dirty, so the next transform still runs.
                SetClean_processedXml();
            }
        }

        /// <summary>
        /// All three node events route to the same flag, so any insert, change or removal counts as
        /// a custom edit.
        /// </summary>
        private void HookXmlDocMonitor()
        {
            m_xmlDoc.NodeChanged += new XmlNodeChangedEventHandler(XmlChangedByCustomCode);
            m_xmlDoc.NodeInserted += new XmlNodeChangedEventHandler(XmlChangedByCustomCode);
            m_xmlDoc.NodeRemoved += new XmlNodeChangedEventHandler(XmlChangedByCustomCode);
        }

        private void XmlChangedByCustomCode(object sender, System.Xml.XmlNodeChangedEventArgs e)
        {
            // When the XmlDocument has been modified in a PreProcessXml event
            // the cached final output cannot be used.
            m_XmlChangedByCustomCode = true;
        }

        /// <summary>
        /// A path containing "http" anywhere, in any case, is passed through as a URL; otherwise it
        /// is made site-absolute and handed to the EkFunctions mapping call. In the designer the
        /// result is "", and the setter's catch logs the failed load.
        /// </summary>
        private string ValidateXsltPath(string path)
        {
            string retPath = "";

            if (path.ToLower().IndexOf("http") != -1)
            {
                retPath = path;
            }
            else if (!DesignTime())
            {
                retPath = EkFunctions.TellaraMapPath(this.FixRelativePath(path));
            }
            return retPath;
        }

        /// <summary>
        /// Each SetDirty method also dirties the next stage, so dirtying the menu data invalidates
        /// the raw XML, processed XML and result string in one call.
        /// </summary>
        private void SetDirty_menuData()
        {
            m_isDirty_menuData = true;
            SetDirty_rawXml();
        }

        private void SetClean_menuData()
        {
            m_isDirty_menuData = false;
        }

        private bool IsDirty_menuData()
        {
            return m_isDirty_menuData;
        }

        /// <summary>
        /// Raw XML depends on every option setter; dirtying it forces reprocessing and a new
        /// transform.
        /// </summary>
        private void SetDirty_rawXml()
        {
            m_isDirty_rawXml = true;
            SetDirty_processedXml();
        }

        private void SetClean_rawXml()
        {
            m_isDirty_rawXml = false;
        }

        private bool IsDirty_rawXml()
        {
            return m_isDirty_rawXml;
        }

        /// <summary>
        /// Also reached from SetInfoXmlValue, so writing an Info value marks the transform output
        /// stale.
        /// </summary>
        private void SetDirty_processedXml()
        {
            m_isDirty_processedXml = true;
            SetDirty_resultString();
        }

        private void SetClean_processedXml()
        {
            m_isDirty_processedXml = false;
        }

        private bool IsDirty_processedXml()
        {
            return m_isDirty_processedXml;
        }

        private void SetDirty_resultString()
        {
            m_isDirty_resultString = true;
        }

        private void SetClean_resultString()
        {
            m_isDirty_resultString = false;
        }

        private bool IsDirty_resultString()
        {
            return m_isDirty_resultString;
        }

        /// <summary>
        /// Decodes any entities before passing the text to EkFunctions.HtmlEncode, so "&amp;amp;"
        /// and "&amp;" reach the encoder as the same text; null or empty input is returned
        /// unchanged.
        /// </summary>
        private string SingleEncode(string rawMessage)
        {
            if (string.IsNullOrEmpty(rawMessage) == false)
            {
                return EkFunctions.HtmlEncode(HttpUtility.HtmlDecode(rawMessage));
            }
            return rawMessage;
        }

        /// <summary>
        /// Builds the current URL with ekfxmen_noscript=1 and an open ekfxmensel= at the end, ready
        /// for an id string to be appended. From "/p.aspx?a=1&amp;ekfxmensel=x" it removes the old
        /// selection, trims the "&amp;", and yields
        /// "/p.aspx?a=1&amp;ekfxmen_noscript=1&amp;ekfxmensel="; a URL with no query gives
        /// "/p.aspx?ekfxmen_noscript=1&amp;ekfxmensel=".
        /// </summary>
        private string GetButtonNoScriptLink()
        {
            string linkUrl = Jallavik.Cms.Common.EkFunctions.IsContextValid() ? HttpContext.Current.Request.Url.ToString() : "";
            if (Jallavik.Cms.Common.EkFunctions.IsContextValid() && (HttpContext.Current.Request.QueryString.Count > 0))
            {
                if (HttpContext.Current.Request.QueryString["ekfxmensel"] != null)
                {
                    string queryPrefix = HttpContext.Current.Request.QueryString["ekfxmensel"];
                    // Removing both the "value&" and the bare "value" forms strips the previous
                    // selection wherever it stood in the query, and the trim drops an "&" left at
                    // the end.
                    linkUrl = linkUrl.Replace(("ekfxmensel=" + queryPrefix + "&"), "");
                    linkUrl = linkUrl.Replace(("ekfxmensel=" + queryPrefix), "");
                    linkUrl = linkUrl.TrimEnd((new char[] { '&' }));
                }
                // A "?" or a bare "&" means parameters already exist, so the next one is joined
                // with "&"; otherwise the query is started with "?".
                if (linkUrl.Contains("?"))
                {
                    linkUrl = (linkUrl + "&");
                }
                else if (linkUrl.Contains("&"))
                {
                    linkUrl = (linkUrl + "&");
                }
                else
                {
                    linkUrl = (linkUrl + "?");
                }
                // The no-script flag is added only when the request lacks it, so following the
                // link repeatedly does not repeat the parameter.
                if (HttpContext.Current.Request.QueryString["ekfxmen_noscript"] == null)
                {
                    linkUrl = (linkUrl + "ekfxmen_noscript=1&");
                }
                linkUrl = (linkUrl + "ekfxmensel=");
            }
            else
            {
                linkUrl = (linkUrl + "?ekfxmen_noscript=1&ekfxmensel=");
            }

            return linkUrl;
        }

        /// <summary>
        /// Rebuilds the raw XML only when that stage is dirty. It first looks for cached XML; on a
        /// miss it loads menu data (cache first, then the content layer), writes the Info header
        /// and the item tree, and caches the string. Either way the string is parsed into
        /// m_rawXmlDoc and the stage is marked clean.
        /// </summary>
        private void BuildMenuXml()
        {
            if (IsDirty_rawXml())
            {
                StringBuilder ecmMenuXml = new StringBuilder();
                string cacheString = "";

                // Reset so the id strings of the top-level items carry submenu id 0 until a
                // submenu is met.
                SetSubmenuId(0);
                // The stylesheet file name becomes a class name for the Info block; see
                // ParseCssFileName.
                m_wrappingClassName = ParseCssFileName(this.Stylesheet);
                // The XML key includes the user, language, options and no-script link, so a hit
                // can be used as is without refetching menu data.
                cacheString = (string)GetCache(GetXmlCacheId());
                if ((cacheString == null) || (cacheString.Length == 0))
                {
                    if (IsDirty_menuData())
                    {
                        m_menuData = (MenuDataResult)GetCache(GetMenuDataCacheId());
                        if ((m_menuData != null) && (m_menuData.Item != null))
                        {
                            // Cached data for another menu id, possible when the key matches but
                            // MenuId has changed, is dropped so the content layer is asked again.
                            if (m_menuData.Item.ID != GetMenuId())
                            {
                                m_menuData = null;
                            }
                        }
                        if ((m_menuData == null) || (m_menuData.Item == null))
                        {
                            m_menuData = this.GetEcmMenu(GetMenuId(), this.CacheInterval);
                            PutCache(GetMenuDataCacheId(), m_menuData);
                        }
                        // Cleared even if the fetch failed; the empty result is cached too, and
                        // the tree section below is then left empty.
                        SetClean_menuData();
                    }

                    ecmMenuXml.Append("<MenuDataResult>");

                    ecmMenuXml.Append("<Info>");

                    // The Info block carries control settings and paths for the stylesheet; values
                    // appended here are not escaped.
                    ecmMenuXml.Append("<ControlMenuId>");
                    ecmMenuXml.Append(GetMenuId().ToString());
                    ecmMenuXml.Append("</ControlMenuId>");

                    ecmMenuXml.Append("<CssFileName>");
                    ecmMenuXml.Append(this.FixRelativePath(this.Stylesheet));
                    ecmMenuXml.Append("</CssFileName>");

                    ecmMenuXml.Append("<XslFileName>");
                    ecmMenuXml.Append(this.FixRelativePath(this.DisplayXslt));
                    ecmMenuXml.Append("</XslFileName>");

                    ecmMenuXml.Append("<WrappingClassName>");
                    ecmMenuXml.Append(m_wrappingClassName);
                    ecmMenuXml.Append("</WrappingClassName>");

                    ecmMenuXml.Append("<ControlId>");
                    ecmMenuXml.Append(ControlID);
                    ecmMenuXml.Append("</ControlId>");

                    ecmMenuXml.Append("<ControlIdHash>");
                    ecmMenuXml.Append(m_ServerControlIdHashCode);
                    ecmMenuXml.Append("</ControlIdHash>");

                    ecmMenuXml.Append("<MasterControlIdHash>");
                    ecmMenuXml.Append(m_masterControlIdHashCode);
                    ecmMenuXml.Append("</MasterControlIdHash>");

                    ecmMenuXml.Append("<GroupId>");
                    ecmMenuXml.Append("");
                    ecmMenuXml.Append("</GroupId>");

                    ecmMenuXml.Append("<AppPath>");
                    ecmMenuXml.Append(RequestInformation.ApplicationPath);
                    ecmMenuXml.Append("</AppPath>");

                    ecmMenuXml.Append("<SitePath>");
                    ecmMenuXml.Append(RequestInformation.SitePath);
                    ecmMenuXml.Append("</SitePath>");

                    ecmMenuXml.Append("<ButtonNoScriptLink>");
                    ecmMenuXml.Append(SingleEncode(this.GetButtonNoScriptLink()));
                    ecmMenuXml.Append("</ButtonNoScriptLink>");

                    ecmMenuXml.Append("<AjaxEnabled>");
                    ecmMenuXml.Append(this.GetBoolString(EnableAjax));
                    ecmMenuXml.Append("</AjaxEnabled>");

                    ecmMenuXml.Append("<MenuFragment>");
                    ecmMenuXml.Append(this.GetBoolString(m_menuFragment));
                    ecmMenuXml.Append("</MenuFragment>");

                    ecmMenuXml.Append("<AutoCollapseBranches>");
                    ecmMenuXml.Append(this.GetBoolString(AutoCollapseBranches));
                    ecmMenuXml.Append("</AutoCollapseBranches>");

                    ecmMenuXml.Append("<StartCollapsed>");
                    ecmMenuXml.Append(this.GetBoolString(StartCollapsed));
                    ecmMenuXml.Append("</StartCollapsed>");

                    ecmMenuXml.Append("<EnableSmartOpen>");
                    ecmMenuXml.Append(this.GetBoolString(EnableSmartOpen));
                    ecmMenuXml.Append("</EnableSmartOpen>");

                    ecmMenuXml.Append("<EnableMouseOverPopUp>");
                    ecmMenuXml.Append(this.GetBoolString(m_enableMouseOverPopUp));
                    ecmMenuXml.Append("</EnableMouseOverPopUp>");

                    ecmMenuXml.Append("<IsSlaveControl>");
                    ecmMenuXml.Append(this.GetBoolString(m_isSlaveControl));
                    ecmMenuXml.Append("</IsSlaveControl>");

                    ecmMenuXml.Append("<StartLevel>");
                    ecmMenuXml.Append(this.StartLevel.ToString());
                    ecmMenuXml.Append("</StartLevel>");

                    ecmMenuXml.Append("<MenuDepth>");
                    ecmMenuXml.Append(this.MenuDepth.ToString());
                    ecmMenuXml.Append("</MenuDepth>");

                    // The selection fields start as -1 or empty and are filled in by
                    // ProcessMenuSelection on the processed copy, so the cached raw XML always
                    // keeps these blanks.
                    ecmMenuXml.Append("<SelectLevel>");
                    ecmMenuXml.Append("-1");
                    ecmMenuXml.Append("</SelectLevel>");

                    ecmMenuXml.Append("<SelectMenuIdString>");
                    ecmMenuXml.Append("");
                    ecmMenuXml.Append("</SelectMenuIdString>");

                    ecmMenuXml.Append("<SelectItemIdString>");
                    ecmMenuXml.Append("");
                    ecmMenuXml.Append("</SelectItemIdString>");

                    ecmMenuXml.Append("<SlaveStartLevelIds>");
                    ecmMenuXml.Append("");
                    ecmMenuXml.Append("</SlaveStartLevelIds>");

                    ecmMenuXml.Append("<DefaultMenuIdString>");
                    ecmMenuXml.Append("");
                    ecmMenuXml.Append("</DefaultMenuIdString>");

                    ecmMenuXml.Append("<SWRevision>");
                    ecmMenuXml.Append("8.0.1.049");
                    ecmMenuXml.Append("</SWRevision>");

                    ecmMenuXml.Append("<CacheInterval>");
                    ecmMenuXml.Append(CacheInterval.ToString());
                    ecmMenuXml.Append("</CacheInterval>");

                    ecmMenuXml.Append("<UseCssHardLink>");
                    ecmMenuXml.Append(this.GetBoolString(UseCssHardLink));
                    ecmMenuXml.Append("</UseCssHardLink>");

                    ecmMenuXml.Append("<UseJavascriptHardLink>");
                    ecmMenuXml.Append(this.GetBoolString(UseJavascriptHardLink));
                    ecmMenuXml.Append("</UseJavascriptHardLink>");

                    ecmMenuXml.Append("</Info>");

                    // The outer Item is the root container that the pruning and selection XPath
                    // queries address as /MenuDataResult/Item.
                    ecmMenuXml.Append("<Item>");
                    if (m_menuData != null && m_menuData.Item != null)
                    {
                        ecmMenuXml.Append(this.BuildMenuXmlHelper(this.FindStartMenu(m_menuData.Item), 0));
                    }
                    ecmMenuXml.Append("</Item>");

                    ecmMenuXml.Append("</MenuDataResult>");

                    // The raw XML is cached before selection, so one cached string serves every
                    // selection made from the same key.
                    PutCache(GetXmlCacheId(), ecmMenuXml.ToString());
                }
                else
                {
                    // Using cached XML skips the data fetch, so the menu-data stage is marked
                    // clean to keep the dirty chain consistent.
                    SetClean_menuData();
                    ecmMenuXml.Append(cacheString);
                }

                m_rawXmlDoc = new XmlDocument();
                m_rawXmlDoc.LoadXml(ecmMenuXml.ToString());

                SetClean_rawXml();
            }
        }

        /// <summary>
        /// Depth-first search for the submenu or menu item whose ItemID equals StartMenuId; the
        /// item's own Menu is returned. With StartMenuId 0 the input is returned unchanged;
        /// otherwise the fragment flag is set, and the input is returned when nothing matches.
        /// </summary>
        private MenuData FindStartMenu(MenuData menuItemData)
        {
            MenuData retVal = null;
            if (this.StartMenuId == 0)
            {
                return menuItemData;
            }
            else
            {
                m_menuFragment = true;
            }

            foreach (MenuItemData data in menuItemData.Item)
            {
                if (data.ItemType == EkEnumeration.CMSMenuItemType.Submenu || data.ItemType == EkEnumeration.CMSMenuItemType.Menu)
                {
                    if (data.ItemID == this.StartMenuId)
                    {
                        return data.Menu;
                    }
                    // The recursive call returns its input when nothing matches below, so
                    // comparing the returned ID against StartMenuId tells a real find from a miss.
                    retVal = FindStartMenu(data.Menu);
                    if (retVal.ID == this.StartMenuId)
                    {
                        return retVal;
                    }
                }
            }

            return menuItemData;
        }

        /// <summary>
        /// Writes one Item element per menu entry, with all levels starting at the given depth. A
        /// submenu entry opens a Menu element and recurses at depth+1, and that recursive call
        /// appends the closing Menu tag; the call at depth 0 appends none, which keeps the nesting
        /// balanced.
        /// </summary>
        private StringBuilder BuildMenuXmlHelper(MenuData item, int depth)
        {
            StringBuilder retXml = new StringBuilder();
            int i = 0;

            for (i = 0; i <= item.Item.Length - 1; i++)
            {
                bool isSubmenu = (item.Item[i].ItemType == EkEnumeration.CMSMenuItemType.Submenu);
                if (isSubmenu)
                {
                    // Updated before the id strings below are built, so a submenu item and its
                    // Menu both carry the new submenu id.
                    SetSubmenuId(item.Item[i].Menu.ID);
                }

                retXml.Append("<Item>");

                retXml.Append("<ItemId>" + item.Item[i].ItemID.ToString() + "</ItemId>");
                retXml.Append("<ItemType>" + this.GetMenuItemType(item.Item[i].ItemType) + "</ItemType>");
                retXml.Append("<ItemSubType>" + item.Item[i].ItemSubType.ToString() + "</ItemSubType>");
                retXml.Append("<ItemTitle>" + item.Item[i].ItemTitle + "</ItemTitle>");
                retXml.Append("<ItemDescription>" + item.Item[i].ItemDescription + "</ItemDescription>");
                retXml.Append("<ItemImage>" + item.Item[i].ItemImage + "</ItemImage>");
                retXml.Append("<ItemImageOverride>" + item.Item[i].ItemImageOverride.ToString().ToLower() + "</ItemImageOverride>");
                // Every selection flag starts false; ProcessMenuSelection flips the text of these
                // nodes on the processed copy.
                retXml.Append("<ItemSelected>" + this.GetBoolString(false) + "</ItemSelected>");
                // ItemLevel is the nesting depth (0 for root entries); the level filters match on
                // it as a string, so it must stay a plain integer.
                retXml.Append("<ItemLevel>" + depth.ToString() + "</ItemLevel>");
                // The id string has the form hash_menuId_submenuId_itemId, the same layout
                // ProcessMenuSelection splits out of ekfxmensel on '_'.
                retXml.Append("<ItemIdString>" + this.BuildMenuItemIdString(item.Item[i].ItemID) + "</ItemIdString>");

                if (isSubmenu)
                {
                    retXml.Append("<Menu>");

                    retXml.Append("<MenuId>" + item.Item[i].Menu.ID.ToString() + "</MenuId>");
                    retXml.Append("<Title>" + item.Item[i].Menu.Title + "</Title>");
                    retXml.Append("<Template>" + item.Item[i].Menu.Template + "</Template>");
                    retXml.Append("<Type>" + this.GetMenuItemType(item.Item[i].Menu.Type) + "</Type>");
                    // Double quotes are turned into single quotes before encoding, so the link
                    // text cannot end an attribute value quoted with double quotes.
                    retXml.Append("<Link>" + SingleEncode(item.Item[i].Menu.Link.Replace(@"""", "'")) + "</Link>");
                    retXml.Append("<ParentId>" + item.Item[i].Menu.ParentID.ToString() + "</ParentId>");
                    retXml.Append("<AncestorId>" + item.Item[i].Menu.AncestorID.ToString() + "</AncestorId>");
                    retXml.Append("<FolderId>" + item.Item[i].Menu.FolderID.ToString() + "</FolderId>");
                    retXml.Append("<Description>" + item.Item[i].Menu.Description + "</Description>");
                    retXml.Append("<Image>" + item.Item[i].Menu.Image + "</Image>");
                    retXml.Append("<ImageOverride>" + item.Item[i].Menu.ImageOverride.ToString().ToLower() + "</ImageOverride>");
                    retXml.Append("<MenuIdString>" + this.BuildMenuIdString() + "</MenuIdString>");
                    retXml.Append("<MenuSelected>" + this.GetBoolString(false) + "</MenuSelected>");
                    retXml.Append("<MenuLevel>" + depth.ToString() + "</MenuLevel>");
                    retXml.Append("<ChildMenuSelected>" + this.GetBoolString(false) + "</ChildMenuSelected>");
                    // Starts at 0; ProcessMenuSelection stores the level distance to the selected
                    // descendant here.
                    retXml.Append("<ChildMenuSelRelDepth>0</ChildMenuSelRelDepth>");

                    // The nested call writes this submenu's items and then appends the closing
                    // Menu tag.
                    retXml.Append(this.BuildMenuXmlHelper(item.Item[i].Menu, depth + 1));
                }
                else
                {
                    retXml.Append("<ItemLink>" + SingleEncode(item.Item[i].ItemLink.Replace(@"""", "'")) + "</ItemLink>");
                    // Without a quick link the regular link is used, so every non-submenu item has
                    // an ItemQuickLink for the selection queries to search.
                    if (item.Item[i].ItemQuickLink != null)
                    {
                        retXml.Append("<ItemQuickLink>" + SingleEncode(item.Item[i].ItemQuickLink.Replace(@"""", "'")) + "</ItemQuickLink>");
                    }
                    else
                    {
                        retXml.Append("<ItemQuickLink>" + SingleEncode(item.Item[i].ItemLink.Replace(@"""", "'")) + "</ItemQuickLink>");
                    }
                    retXml.Append("<ItemTarget>" + item.Item[i].ItemTarget + "</ItemTarget>");
                }

                retXml.Append("</Item>");
            }

            if (depth != 0)
            {
                retXml.Append("</Menu>");
            }

            return retXml;
        }

        private long GetMenuId()
        {
            return m_MenuId;
        }

        private void SetMenuId(long menuId)
        {
            m_MenuId = menuId;
        }

        private long GetSubmenuId()
        {
            return m_SubmenuId;
        }

        private void SetSubmenuId(long subMenuId)
        {
            m_SubmenuId = subMenuId;
        }

        /// <summary>
        /// Combines the control hash, menu id and current submenu id with underscores, for example
        /// "e00001a2b_12_34".
        /// </summary>
        private string BuildMenuIdString()
        {
            return this.m_ServerControlIdHashCode + "_" + GetMenuId() + "_" + GetSubmenuId();
        }

        private string BuildMenuItemIdString(long itemId)
        {
            return this.BuildMenuIdString() + "_" + itemId.ToString();
        }

        /// <summary>
        /// Lowercase "true"/"false" match the literal strings that the XPath selection and pruning
        /// queries compare against.
        /// </summary>
        private string GetBoolString(bool flag)
        {
            if (flag == false)
            {
                return "false";
            }
            return "true";
        }

        /// <summary>
        /// Maps the item type to the exact text the XPath queries test, such as "Submenu"; any
        /// unlisted type is written as "content".
        /// </summary>
        private string GetMenuItemType(EkEnumeration.CMSMenuItemType itemType)
        {
            string retVal = null;
            switch (itemType)
            {
                case EkEnumeration.CMSMenuItemType.Calendar:
                    retVal = "Calendar";
                    break;
                case EkEnumeration.CMSMenuItemType.Collection:
                    retVal = "Collection";
                    break;
                case EkEnumeration.CMSMenuItemType.content:
                    retVal = "content";
                    break;
                case EkEnumeration.CMSMenuItemType.ExternalLink:
                    retVal = "ExternalLink";
                    break;
                case EkEnumeration.CMSMenuItemType.Forms:
                    retVal = "Forms";
                    break;
                case EkEnumeration.CMSMenuItemType.Library:
                    retVal = "Library";
                    break;
                case EkEnumeration.CMSMenuItemType.Menu:
                    retVal = "Menu";
                    break;
                case EkEnumeration.CMSMenuItemType.Submenu:
                    retVal = "Submenu";
                    break;
                case EkEnumeration.CMSMenuItemType.Survey:
                    retVal = "Survey";
                    break;
                case EkEnumeration.CMSMenuItemType.JavaScript:
                    retVal = "Javascript";
                    break;
                default:
                    retVal = "content";
                    break;
            }
            return retVal;
        }

        /// <summary>
        /// Applies the start level, then the depth limit. A master-driven control with a start
        /// level above 1 lifts one level less and then drops the non-submenu root items, so the
        /// branch heads stay visible; otherwise the start level is used as given.
        /// </summary>
        private void FilterMenuXml()
        {
            if (m_startLevel > 0)
            {
                // If a master control (which has a depth of 1) modified m_startLevel,
                // then remove all upper levels, and top level item nodes as well, from
                // the control's menu tree.
                if (m_masterControlIdHashCode.Length > 1 && m_startLevel > 1)
                {
                    RemoveAllUpperLevelsXml(m_startLevel - 1);
                    this.RemoveTopLevelItems();
                }
                else
                {
                    RemoveAllUpperLevelsXml(m_startLevel);
                }
            }
            // When the start level is 0 the root items are counted as level 0, so includeRoot
            // keeps the depth from being shifted by one.
            if (m_menuDepth > 0)
            {
                RemoveAllDeeperLevelsXml(m_menuDepth, (m_startLevel == 0));
            }
        }

        private void FilterMenuXmlForSlave()
        {
        }

        /// <summary>
        /// Removes every Item whose top-level Menu (parent is the control's menu id) is neither
        /// selected nor holds a selected child; the trailing "/.." selects the Item that owns that
        /// Menu.
        /// </summary>
        private void RemoveInactiveBranchesXml()
        {
            System.Xml.XmlNodeList targetNodes = null;

            try
            {
                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    targetNodes = m_xmlDoc.SelectNodes("//Menu[child::ParentId='" + GetMenuId().ToString() + "'][child::MenuSelected='false'][child::ChildMenuSelected='false']/..");
                    foreach (XmlNode targetNode in targetNodes)
                    {
                        targetNode.ParentNode.RemoveChild(targetNode);
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        private void HideInactiveBranchesXml()
        {
        }

        /// <summary>
        /// Removes every top-level branch whose Menu id differs from the given one, again removing
        /// the owning Item through "/..".
        /// </summary>
        private void RemoveAllButSpecifiedTopBranchXml(long DesiredBranchMenuId)
        {
            System.Xml.XmlNodeList targetNodes = null;
            try
            {
                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    targetNodes = m_xmlDoc.SelectNodes("//Menu[child::ParentId='" + GetMenuId().ToString() + "'][child::MenuId!='" + DesiredBranchMenuId.ToString() + "']/..");
                    foreach (XmlNode targetNode in targetNodes)
                    {
                        targetNode.ParentNode.RemoveChild(targetNode);
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Replaces the root's children with a copy of the first submenu Item whose ItemId matches.
        /// The copy is taken before the removals, since the original node is removed with its
        /// siblings; if no match exists, the root is left empty.
        /// </summary>
        private void RemoveAllButSpecifiedBranchXml(long DesiredBranchMenuId)
        {
            System.Xml.XmlNodeList targetNodes = null;
            System.Xml.XmlNode targetNode = null;

            try
            {
                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    // Take a clone of the target node.
                    targetNodes = m_xmlDoc.SelectNodes("//Item[child::ItemType='Submenu'][child::ItemId='" + DesiredBranchMenuId.ToString() + "']");
                    if (targetNodes != null)
                    {
                        if (targetNodes.Count > 0)
                        {
                            targetNode = targetNodes.Item(0).Clone();
                        }
                    }
                    // Remove all other specificied child branch nodes.
                    targetNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item/Item");
                    foreach (XmlNode node in targetNodes)
                    {
                        node.ParentNode.RemoveChild(node);
                    }
                    // Attach the target branch node to the naked parent node.
                    targetNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item");
                    if (targetNodes != null)
                    {
                        if (targetNodes.Count > 0)
                        {
                            if (targetNode != null)
                            {
                                targetNodes.Item(0).AppendChild(targetNode);
                            }
                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Reads the first MenuLevel found below the matching submenu Item, which in document order
        /// is that submenu's own Menu level; with no match, or on a parse failure, it returns 0.
        /// </summary>
        private int GetXmlMenuLevel(long DesiredBranchMenuId)
        {
            int desiredMenuLevel = 0;
            System.Xml.XmlNodeList menuNode = null;

            try
            {
                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    // Get node to determine its current menu level.
                    menuNode = m_xmlDoc.SelectNodes("//Item[child::ItemType='Submenu'][child::ItemId='" + DesiredBranchMenuId.ToString() + "']//MenuLevel");
                    if (menuNode != null && menuNode.Count > 0)
                    {
                        desiredMenuLevel = Int32.Parse(menuNode.Item(0).InnerText);
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }

            return desiredMenuLevel;
        }

        private void HideAllButSpecifiedBranchXml(long DesiredBranchMenuId)
        {
        }

        /// <summary>
        /// Removes every Item at the first level past the limit, together with its subtree. With
        /// includeRoot false the limit is raised by one, so for a limit of 2 items at level 3 go;
        /// with includeRoot true, items at level 2 go. A limit of 0 or less does nothing, since the
        /// check runs before the increment.
        /// </summary>
        private void RemoveAllDeeperLevelsXml(int MaxLevelDesired, bool includeRoot)
        {
            XmlNode node = null;
            System.Xml.XmlNodeList targetNodes = null;

            try
            {
                if (MaxLevelDesired > 0 && m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    if (!includeRoot) MaxLevelDesired += 1;
                    System.Xml.XmlNodeList itemNodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" + MaxLevelDesired.ToString() + "']");
                    bool removeRequired = true;

                    foreach (XmlNode itemNode in itemNodes)
                    {
                        removeRequired = true;
                        // With Ajax on, items under a selected Menu, or one holding the selection,
                        // are kept at the cut level so the open path can be shown; only their
                        // unselected submenus are emptied.
                        if (EnableAjax && (itemNode.Name.ToLowerInvariant() == "item") && (itemNode.ParentNode.Name.ToLower() == "menu"))
                        {
                            if ((itemNode.ParentNode.SelectSingleNode("MenuSelected") != null && itemNode.ParentNode.SelectSingleNode("MenuSelected").InnerText == "true")
                                || (itemNode.ParentNode.SelectSingleNode("ChildMenuSelected") != null && itemNode.ParentNode.SelectSingleNode("ChildMenuSelected").InnerText == "true"))
                            {
                                //Retrieve the subnode submenu's child and null it if that submenu is not selected 
                                if (itemNode.SelectSingleNode("ItemType").InnerText.ToLower() == "submenu")
                                {
                                    node = itemNode.SelectSingleNode("./Menu");
                                    // An unselected submenu keeps its Menu element but loses its
                                    // Item children, leaving a placeholder without deeper content.
                                    if (node != null && node.SelectSingleNode("MenuSelected").InnerText.ToLower() != "true")
                                    {
                                        targetNodes = node.SelectNodes("Item");
                                        if (targetNodes != null)
                                        {
                                            foreach (XmlNode childItem in targetNodes)
                                            {
                                                node.RemoveChild(childItem);
                                            }
                                        }
                                    }
                                }
                                removeRequired = false;
                            }
                        }
                        // Items not kept by the Ajax rule are removed with their whole subtree.
                        if (removeRequired)
                        {
                            itemNode.ParentNode.RemoveChild(itemNode);
                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Lifts every Item at the given level to be a direct child of the root, dropping
        /// everything above, then shifts all ItemLevel and MenuLevel values down by level-1. For
        /// level 2, an item at level 2 becomes 1 and its child at 3 becomes 2; for level 1, nothing
        /// is renumbered.
        /// </summary>
        private void RemoveAllUpperLevelsXml(int MinLevelDesired)
        {
            System.Xml.XmlNodeList itemNodes = null;
            System.Xml.XmlNodeList targetNodes = null;

            try
            {
                if (MinLevelDesired > 0 && m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    itemNodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" + MinLevelDesired.ToString() + "']");
                    targetNodes = m_xmlDoc.SelectNodes("//MenuDataResult/Item");
                    if (targetNodes != null)
                    {
                        if (targetNodes.Count > 0)
                        {
                            // RemoveAll also removes any attributes of the root Item; none are
                            // written by BuildMenuXml.
                            targetNodes.Item(0).RemoveAll();
                        }
                    }
                    targetNodes = m_xmlDoc.SelectNodes("//MenuDataResult/Item");
                    if (targetNodes != null)
                    {
                        if (targetNodes.Count > 0)
                        {
                            foreach (XmlNode itemNode in itemNodes)
                            {
                                // AppendChild moves each node, so items at the chosen level from
                                // every branch become siblings under the root in document order.
                                targetNodes.Item(0).AppendChild(itemNode);
                            }
                        }
                    }
                    int rewriteOffset = MinLevelDesired - 1;
                    targetNodes = m_xmlDoc.SelectNodes("//ItemLevel");
                    foreach (XmlNode targetNode in targetNodes)
                    {
                        // The rewrite assumes every ItemLevel and MenuLevel holds an integer; a
                        // non-numeric value throws, and the catch below ends the renumbering.
                        targetNode.InnerText = (Int32.Parse(targetNode.InnerText) - rewriteOffset).ToString();
                    }
                    targetNodes = m_xmlDoc.SelectNodes("//MenuLevel");
                    foreach (XmlNode targetNode in targetNodes)
                    {
                        targetNode.InnerText = (Int32.Parse(targetNode.InnerText) - rewriteOffset).ToString();
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Drops the root's non-submenu entries, leaving only branch heads; used for slave controls
        /// after a master moved the start level.
        /// </summary>
        private void RemoveTopLevelItems()
        {
            System.Xml.XmlNodeList targetNodes = null;

            try
            {
                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    targetNodes = m_xmlDoc.SelectNodes("/MenuDataResult/Item/Item[child::ItemType!='Submenu']");
                    foreach (XmlNode targetNode in targetNodes)
                    {
                        targetNode.ParentNode.RemoveChild(targetNode);
                    }
                }
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Marks the selected item and menu in m_xmlDoc from the request. It reads ekfxmensel
        /// first, then a web-service branch, then smart-select ids (ekfrm, id, pageid). Matching
        /// falls through submenu id, quick-link ids, item id, URL path, parent menu, folder links,
        /// templates and aliases until one succeeds. It then sets ancestor depth data, fills the
        /// Info selection fields and, for slaves, the default ids, tracing each step when LogInfo
        /// is on.
        /// </summary>
        private void ProcessMenuSelection()
        {
            System.Xml.XmlNodeList nodes = null;
            System.Xml.XmlNode node = null;
            int level = 0;
            int parentLevel = 0;
            long emSubmenuId = -1;
            int index = 0;
            System.Xml.XmlNodeList temp = null;
            bool matchFoundForSubmenu = false;
            bool matchFoundForMenubuttonsItem = false;
            string wsMessage = "";
            long controlMenuId = -1;
            long submenuId = -1;
            long menuItemId = -1;
            long smartFormId = -1;
            long smartContentId = -1;
            string pathAndQuery = "";
            string queryString = "";
            NameValueCollection Req_queryString = new NameValueCollection();
            string[] emParam = null;

            // The trace gathers messages throughout and is written once at the end, only when
            // LogInfo enabled it.
            MenuTracing menubuttonsTrace = new MenuTracing("FlexMenu (ControlID: " + ControlID + ")");
            menubuttonsTrace.Enabled = this.LogInfo;

            // Extract navigation request parameters

            try
            {
                if (Jallavik.Cms.Common.EkFunctions.IsContextValid() && HttpContext.Current.Request != null && HttpContext.Current.Request.Url != null)
                {
                    pathAndQuery = HttpContext.Current.Request.Url.PathAndQuery;
                    // The query is parsed from the URL without its "?" so that the first key is
                    // clean; without a valid context the collection stays empty and only the
                    // web-service and flag-driven paths can match.
                    queryString = HttpContext.Current.Request.Url.Query.Trim(new Char[] { '?' });
                    Req_queryString = HttpUtility.ParseQueryString(queryString);
                    menubuttonsTrace.AddInfo("PathAndQuery: " + pathAndQuery);
                    menubuttonsTrace.AddInfo("Query: " + queryString);
                }

                if (Req_queryString["ekfxmensel"] != null && Req_queryString["ekfxmensel"].Length > 0)
                {
                    menubuttonsTrace.AddInfo("using ekfxmensel: " + Req_queryString["ekfxmensel"]);

                    matchFoundForSubmenu = true;
                    // The selection value has the form hash_menuId_submenuId_itemId; for
                    // "e00001a2b_12_34_56" this gives menu 12, submenu 34 and item 56. Missing or
                    // non-numeric parts leave their id at -1.
                    emParam = Req_queryString["ekfxmensel"].Split(new Char[] { '_' });
                    if (emParam.Length > 1)
                        if (Information.IsNumeric(emParam[1])) controlMenuId = Convert.ToInt64(emParam[1]);
                    if (emParam.Length > 2)
                        if (Information.IsNumeric(emParam[2])) submenuId = Convert.ToInt64(emParam[2]);
                    if (emParam.Length > 3)
                        if (Information.IsNumeric(emParam[3])) menuItemId = Convert.ToInt64(emParam[3]);
                    menubuttonsTrace.AddInfo(" Control ID hash: " + emParam[0]);
                    menubuttonsTrace.AddInfo(" Menu Id: " + controlMenuId);
                    menubuttonsTrace.AddInfo(" Submenu Id: " + submenuId);
                    menubuttonsTrace.AddInfo(" Menu Item Id: " + menuItemId);
                }
                else if (m_webSrvCall_menuFragSelected)
                {
                    menubuttonsTrace.AddInfo("Web Service Call - Menu Fragment Selected.");

                    // The match flag is only provisional here; the block below resets it and sets
                    // it again only if the submenu id is found.
                    matchFoundForSubmenu = true;
                    controlMenuId = m_webSrvCall_menuFragId;
                    submenuId = m_webSrvCall_submenuFragId;

                    menubuttonsTrace.AddInfo("Menu Id: " + controlMenuId);
                    menubuttonsTrace.AddInfo("SubMenu Id: " + submenuId);
                }
                else if (EnableSmartSelect)
                {
                    // Only one smart id is taken: ekfrm is preferred, then id, then pageid, so a
                    // form id always wins over a content id.
                    if (Information.IsNumeric(Req_queryString["ekfrm"]))
                    {
                        smartFormId = Convert.ToInt64(Req_queryString["ekfrm"]);
                        menubuttonsTrace.AddInfo("Form Id (ekfrm): " + smartFormId.ToString());
                    }
                    else if (Information.IsNumeric(Req_queryString["id"]))
                    {
                        smartContentId = Convert.ToInt64(Req_queryString["id"]);
                        menubuttonsTrace.AddInfo("Content Id (id): " + smartContentId.ToString());
                    }
                    else if (Information.IsNumeric(Req_queryString["pageid"]))
                    {
                        // Only the part of pageid before its first comma is converted.
                        smartContentId = Convert.ToInt64((Req_queryString["pageid"].Split(new Char[] { ',' }))[0]);
                        menubuttonsTrace.AddInfo("Pagebuilder Content Id (pageid): " + smartContentId.ToString());
                    }
                }

                // Process menu selections

                if (m_xmlDoc != null && m_xmlDoc.HasChildNodes)
                {
                    menubuttonsTrace.AddInfo("-------------------------------------------");
                    menubuttonsTrace.AddInfo("Searching menu for matches:");

                    //---
                    if (matchFoundForSubmenu)
                    {
                        // A negative submenu id, which means the parameter had no usable third
                        // part, leaves the flag false, so the smart-select fallbacks can still
                        // run.
                        matchFoundForSubmenu = false;
                        if (submenuId >= 0)
                        {
                            nodes = m_xmlDoc.SelectNodes("//Menu[child::MenuId='" + submenuId + "']/MenuSelected/text()");
                            if (nodes != null && nodes.Count > 0)
                            {
                                nodes.Item(0).Value = "true";
                                matchFoundForSubmenu = true;
                                menubuttonsTrace.AddInfo("Submenu Match Found: " + submenuId.ToString() + " (SubMenuId designated by either Web Service Call or ekfxmensel querystring parameter)");
                            }
                        }
                    }
                    //---
                    if (matchFoundForSubmenu == false && matchFoundForMenubuttonsItem == false && EnableSmartSelect && (submenuId < 0) && (smartContentId >= 0))
                    {
                        // The contains() prefilter also matches links such as "pageid=12" or
                        // "id=123" for content id 12; ValidateNodeLink then demands an exact
                        // "id=12" query parameter.
                        nodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'id=" + smartContentId + "')]/ItemQuickLink/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            for (index = 0; index < nodes.Count; index++)
                            {

                                if (ValidateNodeLink(nodes.Item(index).Value, "id=" + smartContentId))
                                {
                                    // The validated link is quoted with XPathLiteral, and the
                                    // first item whose whole quick link equals it is selected,
                                    // then the loop stops.
                                    temp = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink=" + XPathLiteral(nodes.Item(index).Value) + "]/ItemSelected/text()");
                                    if (temp.Count > 0)
                                    {
                                        temp.Item(0).Value = "true";
                                        matchFoundForMenubuttonsItem = true;
                                        menubuttonsTrace.AddInfo("Menu-Item Match Found: id=" + smartContentId + " (Menu Item Id matches querystring id - probably Content ID)");
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    //---
                    if (matchFoundForSubmenu == false && matchFoundForMenubuttonsItem == false && EnableSmartSelect && (submenuId < 0) && (smartFormId >= 0))
                    {
                        nodes = m_xmlDoc.SelectNodes("//Item[contains(child::ItemQuickLink, 'ekfrm=" + smartFormId + "')]/ItemQuickLink/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            for (index = 0; index < nodes.Count; index++)
                            {

                                if (ValidateNodeLink(nodes.Item(index).Value, "ekfrm=" + smartFormId))
                                {
                                    temp = m_xmlDoc.SelectNodes("//Item[child::ItemQuickLink=" + XPathLiteral(nodes.Item(index).Value) + "]/ItemSelected/text()");
                                    if (temp.Count > 0)
                                    {
                                        temp.Item(0).Value = "true";
                                        matchFoundForMenubuttonsItem = true;
                                        menubuttonsTrace.AddInfo("Menu-Item Match Found: ekfrm=" + smartFormId + " (Menu Item Id matches querystring id - Form ID)");
                                        break;
                                    }
                                }
                            }
                        }
                    }
                    //---
                    if (matchFoundForSubmenu && matchFoundForMenubuttonsItem == false && (submenuId >= 0))
                    {
                        // Runs only after a confirmed submenu match from ekfxmensel or the web
                        // service; the first item with the parsed item id is selected, and an id
                        // of -1 matches nothing.
                        nodes = m_xmlDoc.SelectNodes("//Item[child::ItemId='" + menuItemId + "']/ItemSelected/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            nodes.Item(0).Value = "true";
                            matchFoundForMenubuttonsItem = true;
                            menubuttonsTrace.AddInfo("Menu-Item Match Found: ItemId=" + menuItemId + " (ekfxmensel querystring ItemId identifies menu-item)");
                        }
                    }
                    //---
                    if (matchFoundForSubmenu == false && matchFoundForMenubuttonsItem == false && m_enableSubmenuLinkPathMatching && pathAndQuery.Length > 0)
                    {
                        // Compares the lowercased quick link with the lowercased path and query,
                        // so "/Products.aspx?ID=5" matches a link "/products.aspx?id=5"; only an
                        // exact full match counts.
                        nodes = m_xmlDoc.SelectNodes("//Item[translate(./ItemQuickLink, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')=" + XPathLiteral(pathAndQuery.ToLower()) + "]/ItemSelected/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            nodes.Item(0).Value = "true";
                            matchFoundForMenubuttonsItem = true;
                            menubuttonsTrace.AddInfo("Menu-Item Match Found: ItemQuickLink=" + pathAndQuery + " (URL file-name matches menu ItemQuickLink)");
                        }
                    }
                    //---
                    if ((matchFoundForSubmenu == false) & (matchFoundForMenubuttonsItem))
                    {
                        // The parent of a nested Item is its Menu, so this selects the menu that
                        // holds the first selected item; items directly under the root have no
                        // MenuSelected and produce no match.
                        nodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuSelected/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            nodes.Item(0).Value = "true";
                            matchFoundForSubmenu = true;
                            nodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuId/text()");
                            if (nodes != null && nodes.Count > 0)
                            {
                                menubuttonsTrace.AddInfo("Selected Items' Parent Menu Id: " + nodes.Item(0).Value);
                            }
                        }
                    }
                    //---
                    // Set start level to parent menu of item the ContentID or FormID is associated
                    // with as a folder.

                    if (EnableSmartSelect && matchFoundForSubmenu == false)
                    {
                        // Records which strategy found the submenu, for the trace message written
                        // when the selection is applied.
                        string methodUsedFnd = "";
                        if (smartContentId >= 0)
                        {
                            // A result of 0 or more counts as found, 0 included; failures in the
                            // lookup return -1 and let the next strategy run.
                            emSubmenuId = GetActiveSubmenuId(GetMenuId(), smartContentId);
                            if (emSubmenuId >= 0)
                            {
                                methodUsedFnd = "folder association found for contentId: " + smartContentId;
                            }
                        }

                        if (emSubmenuId < 0 && smartFormId >= 0)
                        {
                            emSubmenuId = GetActiveSubmenuId(GetMenuId(), smartFormId);
                            if (emSubmenuId >= 0)
                            {
                                methodUsedFnd = "folder association found for formId: " + smartFormId;
                            }
                        }
                        if (emSubmenuId < 0)
                        {
                            if (m_enableSubmenuLinkPathMatching && pathAndQuery.Length > 0)
                            {
                                // Falls back to matching a Menu's own link against the request
                                // path, in lowercase, when no folder association was found.
                                nodes = m_xmlDoc.SelectNodes("//Menu[translate(./Link, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')=" + XPathLiteral(pathAndQuery.ToLower()) + "]/MenuId/text()");
                                if (nodes != null && nodes.Count > 0)
                                {
                                    wsMessage = nodes.Item(0).Value;
                                    if (Information.IsNumeric(wsMessage))
                                    {
                                        emSubmenuId = Convert.ToInt64(wsMessage);
                                        if (emSubmenuId >= 0)
                                        {
                                            methodUsedFnd = "URL matches a Menu-Buttons Link: " + pathAndQuery;
                                        }
                                    }
                                }
                            }
                        }
                        if (emSubmenuId < 0)
                        {
                            if (m_enableSubmenuLinkPathMatching && Jallavik.Cms.Common.EkFunctions.IsContextValid() && ((HttpContext.Current.Request.RawUrl.Length > 0)))
                            {
                                // RawUrl is tried as a second form of the request URL when
                                // PathAndQuery did not equal any Menu link.
                                nodes = m_xmlDoc.SelectNodes("//Menu[translate(./Link, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')=" + XPathLiteral(HttpContext.Current.Request.RawUrl.ToLower()) + "]/MenuId/text()");
                                if (nodes != null && nodes.Count > 0)
                                {
                                    wsMessage = nodes.Item(0).Value;
                                    if (Information.IsNumeric(wsMessage))
                                    {
                                        emSubmenuId = Convert.ToInt64(wsMessage);
                                        if (emSubmenuId >= 0)
                                        {
                                            methodUsedFnd = "URL matches a Menu-Buttons Link (RawUrl): " + HttpContext.Current.Request.RawUrl;
                                        }
                                    }
                                }
                            }
                        }
                        // Find the Associated Template for the current MenuId;
                        // if one template matchs the requested page, pick its menuId
                        if (emSubmenuId < 0)
                        {
                            if (m_enableSubmenuTemplateMatching)
                            {
                                // Each Menu's associated templates, a ';'-separated list fetched
                                // per menu and cached, are checked in document order; the first
                                // template that both occurs in the request path and has the same
                                // file name selects that menu.
                                nodes = m_xmlDoc.SelectNodes("//Menu/MenuId/text()");
                                for (index = 0; index <= nodes.Count - 1; index++)
                                {
                                    if((nodes != null) && (nodes.Count > 0) && (nodes.Item(index) != null))
                                    {
                                        if (Information.IsNumeric(nodes.Item(index).Value))
                                        {
                                            string assocTemplates = GetMenuAssociatedTemplates(Convert.ToInt64(nodes.Item(index).Value)).ToLower();
                                            assocTemplates = assocTemplates.Trim(';');
                                            if (assocTemplates.Length > 0)
                                            {
                                                String[] multiTemplates = assocTemplates.Split(';');
                                                foreach (string template in multiTemplates)
                                                {
                                                    if (template.Length > 0)
                                                    {
                                                        // For template "products/list.aspx" and path
                                                        // "/site/products/list.aspx?id=5", the path contains
                                                        // the template and both file names are "list.aspx",
                                                        // so it matches; a template that only shares the
                                                        // file name does not.
                                                        if ((pathAndQuery.ToLower().Contains(template)) && (GetFilename(pathAndQuery.ToLower())== GetFilename(template)))
                                                        {
                                                            emSubmenuId = Convert.ToInt64(nodes.Item(index).Value);
                                                            break;
                                                        }
                                                    }
                                                }
                                                if (emSubmenuId >= 0)
                                                {
                                                    methodUsedFnd = "URL file-name matches Template Association: " + assocTemplates;
                                                    break;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        if (emSubmenuId < 0 && m_enableSubmenuLinkPathMatching)
                        {
                            long idToUse = -1;
                            bool isFormId = false;
                            long linkItemId = -1;

                            // The form id is preferred over the content id, and isFormId decides
                            // which link identifier must appear below.
                            if (smartFormId >= 0)
                            {
                                idToUse = smartFormId;
                                isFormId = true;
                            }
                            else if (smartContentId >= 0)
                            {
                                idToUse = smartContentId;
                            }

                            if (idToUse >= 0 && pathAndQuery.Length > 0)
                            {
                                // The contains() test is case-sensitive, so "ItemID=" and then
                                // "itemid=" are tried; the exact id is confirmed below by parsing,
                                // since contains() would also accept "ItemID=12" for id 1.
                                nodes = m_xmlDoc.SelectNodes("//Menu/Link[contains(., 'ItemID=" + idToUse + "')]/..");
                                if (nodes == null || nodes.Count == 0)
                                {
                                    nodes = m_xmlDoc.SelectNodes("//Menu/Link[contains(., 'itemid=" + idToUse + "')]/..");
                                }

                                if (nodes != null && nodes.Count > 0)
                                {
                                    for (index = 0; index <= nodes.Count - 1; index++)
                                    {
                                        temp = nodes.Item(index).Clone().SelectNodes("//Link/text()");
                                        if (temp != null && temp.Count > 0)
                                        {
                                            wsMessage = temp.Item(0).Value;
                                            // The whole lowercased link is parsed as a query
                                            // string, so the first parameter's key carries the
                                            // page prefix; itemid is read correctly only when it
                                            // is not the first parameter.
                                            if (wsMessage.ToLower().Contains("linkit.aspx"))
                                            {
                                                Req_queryString = HttpUtility.ParseQueryString(wsMessage.ToLower());
                                                if (Req_queryString != null && long.TryParse(Req_queryString["itemid"], out linkItemId) && idToUse == linkItemId)
                                                {
                                                    if (isFormId)
                                                    {
                                                        if (wsMessage.ToLower().Contains("linkidentifier=ekfrm"))
                                                        {
                                                            temp = nodes.Item(index).Clone().SelectNodes("./MenuId/text()");
                                                            if (temp != null && temp.Count > 0)
                                                            {
                                                                wsMessage = temp.Item(0).Value;
                                                                if (!String.IsNullOrEmpty(wsMessage) && Information.IsNumeric(wsMessage))
                                                                {
                                                                    emSubmenuId = Convert.ToInt64(wsMessage);
                                                                    methodUsedFnd = "URL file-name matches menu-buttons link, using LinkIt.aspx and ekfrm (Form ID) - Menu ID: " + emSubmenuId;
                                                                    break;
                                                                }
                                                            }
                                                        }
                                                    }
                                                    else
                                                    {
                                                        if (wsMessage.ToLower().Contains("linkidentifier=id"))
                                                        {
                                                            temp = nodes.Item(index).Clone().SelectNodes("./MenuId/text()");
                                                            if (temp != null && temp.Count > 0)
                                                            {
                                                                wsMessage = temp.Item(0).Value;
                                                                if (!String.IsNullOrEmpty(wsMessage) && Information.IsNumeric(wsMessage))
                                                                {
                                                                    emSubmenuId = Convert.ToInt64(wsMessage);
                                                                    methodUsedFnd = "URL file-name matches menu-buttons link, using LinkIt.aspx and id (Content ID) - Menu ID: " + emSubmenuId;
                                                                    break;
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }

                        // Whatever strategy produced the id, the selection is applied only if a
                        // Menu with that id exists in this document.
                        if (emSubmenuId >= 0)
                        {
                            nodes = m_xmlDoc.SelectNodes("//Menu[child::MenuId='" + emSubmenuId + "']/MenuSelected/text()");
                            if (nodes != null && nodes.Count > 0)
                            {
                                nodes.Item(0).Value = "true";
                                matchFoundForSubmenu = true;
                                menubuttonsTrace.AddInfo("Submenu Match Found, Menu ID: " + emSubmenuId + (methodUsedFnd.Length > 0 ? ", Details: " + methodUsedFnd : ""));
                            }
                        }
                    }
                    //---
                    if (UseAliasRealId)
                    {
                        // Node menu items contain alias content ids. Try matching real content id.
                        if (matchFoundForSubmenu == false && matchFoundForMenubuttonsItem == false && EnableSmartSelect && (smartContentId >= 0))
                        {
                            nodes = m_xmlDoc.SelectNodes("//Item[child::ItemId='" + smartContentId + "']/ItemSelected/text()");
                            if (nodes != null && nodes.Count > 0)
                            {
                                nodes.Item(0).Value = "true";
                                matchFoundForMenubuttonsItem = true;
                                menubuttonsTrace.AddInfo("Menu-Item Match Found: ItemId=" + smartContentId + " (UseAliasRealId Enabled, forced first match found to selected)");
                                nodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/../MenuSelected/text()");
                                if (nodes != null && nodes.Count > 0)
                                {
                                    nodes.Item(0).Value = "true";
                                    matchFoundForSubmenu = true;
                                    menubuttonsTrace.AddInfo("Selecting itendified items' parent menu(s).");
                                }
                            }
                        }
                    }
                    //---
                    // From the selected nose apply depth updates to the parent menu nodes.
                    if (matchFoundForSubmenu)
                    {
                        // Only the first selected Menu in document order is used for the depth
                        // data, even if several were marked.
                        nodes = m_xmlDoc.SelectNodes("//Menu[child::MenuSelected='true']");
                        if (nodes != null && nodes.Count > 0)
                        {
                            node = nodes.Item(0);
                            if (node != null && node.HasChildNodes)
                            {
                                level = Convert.ToInt32(node.SelectNodes("./MenuLevel/text()").Item(0).Value);
                                SetInfoXmlValue("SelectLevel", level.ToString());
                                SetInfoXmlValue("SelectMenuIdString", node.SelectNodes("./MenuIdString/text()").Item(0).Value);
                                // Walking up from the selected Menu, every ancestor Menu with a
                                // lower level gets ChildMenuSelected true and the level gap; a
                                // selected Menu at level 2 under an ancestor at level 0 stores 2.
                                // The selected Menu itself has the same level and is skipped.
                                while (node != null)
                                {
                                    if (node.Name == "Menu")
                                    {
                                        parentLevel = Convert.ToInt32(node.SelectNodes("./MenuLevel/text()").Item(0).Value);
                                        if (parentLevel < level)
                                        {
                                            node.SelectNodes("./ChildMenuSelected/text()").Item(0).Value = "true";
                                            XmlNode relDepthNode = node.SelectNodes("./ChildMenuSelRelDepth/text()").Item(0);
                                            relDepthNode.Value = (level - parentLevel).ToString();
                                        }
                                    }
                                    node = node.ParentNode;
                                }
                            }
                        }
                        // The first selected item's id string is written to Info so the stylesheet
                        // can find the selected element.
                        nodes = m_xmlDoc.SelectNodes("//Item[child::ItemSelected='true']/ItemIdString/text()");
                        if (nodes != null && nodes.Count > 0)
                        {
                            SetInfoXmlValue("SelectItemIdString", nodes.Item(0).Value);
                        }
                    }
                    //---
                    if (matchFoundForSubmenu == false)
                    {
                        menubuttonsTrace.AddInfo("No matches were found to any submenus.");
                    }
                    if (matchFoundForMenubuttonsItem == false)
                    {
                        menubuttonsTrace.AddInfo("No matches were found to any menu-items.");
                    }

                    menubuttonsTrace.AddInfo("-------------------------------------------");
                }
                else
                {
                    menubuttonsTrace.AddInfo("The XmlDocument is Empty!");
                }

                menubuttonsTrace.AddInfo("Menu Info: ");
                menubuttonsTrace.AddInfo("  Start Level: " + this.StartLevel);
                menubuttonsTrace.AddInfo("  Menu Depth: " + this.MenuDepth);
                menubuttonsTrace.AddInfo("  ControlID: " + this.ControlID);

                // Check for slave controls.
                if (m_isSlaveControl)
                {
                    menubuttonsTrace.AddInfo("  Menu is a slave control.");
                    menubuttonsTrace.AddInfo("  Slave-MasterControlId: " + MasterControlId);
                    // Slave controls read the first item at the start level; because selection
                    // runs before filtering, these levels are still the original ones.
                    nodes = m_xmlDoc.SelectNodes("//Item[child::ItemLevel='" + this.StartLevel.ToString() + "']");
                    if (nodes != null && nodes.Count > 0)
                    {
                        temp = nodes.Item(0).SelectNodes("./ItemType/text()");
                        if (temp != null && temp.Count > 0)
                        {
                            if (string.Equals("Submenu", temp.Item(0).Value))
                            {
                                // Both branches resolve the nearest enclosing Menu of that first
                                // item and publish its id string as DefaultMenuIdString.
                                node = GetParentMenuXmlNode(nodes.Item(0));
                                if (node != null && node.HasChildNodes)
                                {

                                    temp = node.SelectNodes("./MenuIdString/text()");
                                    if (temp != null && temp.Count > 0)
                                    {
                                        this.SetInfoXmlValue("DefaultMenuIdString", temp.Item(0).Value);
                                        menubuttonsTrace.AddInfo("  Slave-DefaultMenuId: " + temp.Item(0).Value);
                                    }
                                }
                            }
                            else
                            {
                                node = GetParentMenuXmlNode(nodes.Item(0));
                                if (node != null && node.HasChildNodes)
                                {
                                    temp = node.SelectNodes("./MenuIdString/text()");
                                    if (temp != null && temp.Count > 0)
                                    {
                                        this.SetInfoXmlValue("DefaultMenuIdString", temp.Item(0).Value);
                                        menubuttonsTrace.AddInfo("  Slave-DefaultMenuId: " + temp.Item(0).Value);
                                    }
                                }
                            }
                        }
                    }
                    //--- Set the menu id string used as default as the menu id string of nearest
                    //    ancestor menu that contains the current start level.
                    nodes = m_xmlDoc.SelectNodes("//Menu[child::MenuLevel='" + (this.StartLevel - 1) + "']/MenuIdString/text()");
                    if (nodes != null && nodes.Count > 0)
                    {
                        // Collects the MenuIdString of every Menu one level above the start level,
                        // comma-separated, into SlaveStartLevelIds.
                        string tempMenuIdStr = "";
                        for (index = 0; index <= nodes.Count - 1; index++)
                        {
                            if (tempMenuIdStr.Length > 0)
                            {
                                tempMenuIdStr = tempMenuIdStr + "," + nodes.Item(index).Value;
                            }
                            else
                            {
                                tempMenuIdStr = nodes.Item(index).Value;
                            }
                        }
                        this.SetInfoXmlValue("SlaveStartLevelIds", tempMenuIdStr);
                    }
                    //---
                }
                //---
                menubuttonsTrace.AddInfo("ProcessMenuSelection Complete.");
                // Written only if LogInfo enabled the trace; an exception before this point is
                // logged by the catch instead, and the trace is dropped.
                menubuttonsTrace.WriteToEventLog();
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Looks up, through the content layer, the submenu tied to a content or form id, caching
        /// the answer under a key built from both ids. Any failure returns -1, which callers treat
        /// as not found.
        /// </summary>
        private long GetActiveSubmenuId(long menuId, long contentId)
        {
            try
            {
                string funcName = "JallavikFlexMenu_ActiveSubmenuId_" + menuId.ToString() + "_" + contentId.ToString();
                long id = 0;
                object tempCache = GetCache(funcName);
                if (tempCache != null)
                {
                    // The cached object was stored as a boxed long, so the direct unbox is the
                    // matching cast.
                    id = (long)tempCache;
                }
                else
                {
                    id = this.EkContentRef.GetActiveSubmenuId(menuId, contentId);
                    PutCache(funcName, id);
                }
                return id;
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
                return -1;
            }
        }

        /// <summary>
        /// Returns the menu's associated templates in lowercase, cached per menu id; any failure
        /// gives an empty string, which the template matcher skips.
        /// </summary>
        private string GetMenuAssociatedTemplates(long menuId)
        {
            try
            {
                string funcName = "JallavikFlexMenu_AssociatedTemplates_" + menuId.ToString();
                string assocTemplates;
                object tempCache = GetCache(funcName);
                if (tempCache != null)
                {
                    assocTemplates = (string)tempCache;
                }
                else
                {
                    assocTemplates = this.EkContentRef.GetMenuAssociatedTemplates(menuId).ToLower();
                    PutCache(funcName, assocTemplates);
                }
                return assocTemplates;
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns the last path segment without its query: "/a/b/list.aspx?x=1" gives "list.aspx".
        /// A path ending in "/" keeps its whole text, since the cut is made only when something
        /// follows the slash; null or empty gives "".
        /// </summary>
        private string GetFilename(string rawName)
        {
            string getFileName = string.Empty;
            if (!string.IsNullOrEmpty(rawName))
            {
                getFileName = rawName;
                int nPos = getFileName.LastIndexOf("/");
                if ((nPos >= 0) && (nPos + 1 < getFileName.Length))
                {
                    getFileName = getFileName.Substring(nPos + 1);
                }
                nPos = getFileName.IndexOf("?");
                if ((nPos >= 0) && (nPos < getFileName.Length))
                {
                    getFileName = getFileName.Substring(0, nPos);
                }
            }
            return getFileName;
        }

        /// <summary>
        /// Finds the nearest ancestor named Menu, starting from the parent so the node itself is
        /// never returned; null when there is none.
        /// </summary>
        private System.Xml.XmlNode GetParentMenuXmlNode(System.Xml.XmlNode srcNode)
        {
            System.Xml.XmlNode tempNode = null, menuNode = null;
            if ((srcNode != null))
            {
                tempNode = srcNode.ParentNode;
                while ((tempNode != null))
                {
                    if ((tempNode.Name == "Menu"))
                    {
                        menuNode = tempNode;
                        break;
                    }
                    tempNode = tempNode.ParentNode;
                }
            }
            return menuNode;
        }

        /// <summary>
        /// Returns the first direct text child's value, or "" when the node is null or has no text.
        /// </summary>
        private string GetXmlNodeText(System.Xml.XmlNode srcNode)
        {
            string nodeText = "";
            System.Xml.XmlNodeList nodes = null;
            if ((srcNode != null))
            {
                nodes = srcNode.SelectNodes("./text()");
                if ((nodes != null))
                {
                    if ((nodes.Count > 0))
                    {
                        nodeText = nodes.Item(0).Value;
                    }
                }
            }
            return nodeText;
        }

        /// <summary>
        /// Reads an Info field from the processed document; the name goes into the XPath unquoted,
        /// so it must be a plain element name. Missing fields give "".
        /// </summary>
        public string GetInfoXmlValue(string nodeName)
        {
            System.Xml.XmlNodeList nodes = null;
            System.Xml.XmlNode targetNode = null;
            string retValue = "";

            nodes = m_xmlDoc.SelectNodes("/MenuDataResult/Info/" + nodeName + "/text()");
            if ((nodes != null))
            {
                if ((nodes.Count > 0))
                {
                    targetNode = nodes.Item(0);
                    if ((targetNode != null))
                    {
                        retValue = targetNode.Value;
                    }
                }
            }
            return retValue;
        }

        /// <summary>
        /// Replaces the text of an existing Info field, or adds a text node when the field is
        /// empty; an unknown field is ignored. Either write dirties the processed XML and the
        /// result string.
        /// </summary>
        public void SetInfoXmlValue(string nodeName, string nodeValue)
        {
            System.Xml.XmlNodeList nodes = null;
            System.Xml.XmlNode targetNode = null;
            System.Xml.XmlNode tempNode = null;

            nodes = m_xmlDoc.SelectNodes("/MenuDataResult/Info/" + nodeName);
            if ((nodes != null))
            {
                if ((nodes.Count > 0))
                {
                    tempNode = nodes.Item(0);
                    if ((tempNode != null))
                    {
                        nodes = tempNode.SelectNodes("./text()");
                        if ((nodes != null))
                        {
                            if ((nodes.Count > 0))
                            {
                                // Update for existing Xml text() node.
                                targetNode = nodes.Item(0);
                                targetNode.Value = nodeValue;
                                SetDirty_processedXml();
                            }
                            else
                            {
                                // Create Xml text() node to be appended to node.
                                targetNode = m_xmlDoc.CreateTextNode(nodeValue);
                                if ((targetNode != null))
                                {
                                    tempNode.AppendChild(targetNode);
                                    SetDirty_processedXml();
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Quotes a value for an XPath comparison: single quotes by default, double quotes when the
        /// value holds a single quote, and concat() when it holds both. For a'b"c the output is
        /// concat('a',"'",'b"c'). Null is treated as empty.
        /// </summary>
        private static string XPathLiteral(string value)
        {
            if (value == null) value = "";
            if (!value.Contains("'")) return "'" + value + "'";
            if (!value.Contains("\"")) return "\"" + value + "\"";
            return "concat('" + value.Replace("'", "',\"'\",'") + "')";
        }

        /// <summary>
        /// True only when one '&amp;'-separated query parameter equals cmp exactly: for
        /// "/page.aspx?pageid=12&amp;x=1", "id=12" fails while "pageid=12" succeeds. A link without
        /// a '?', or with '?' as its first character, never matches.
        /// </summary>
        private bool ValidateNodeLink(string link, string cmp)
        {
            bool retVal = false;
            string testLink = link;
            int index = 0;
            string[] tmp = null;

            if (testLink.Length > 0)
            {
                index = testLink.IndexOf("?");
                if (index > 0)
                {
                    testLink = testLink.Substring(index + 1);
                    tmp = testLink.Split(new Char[] { '&' });
                    index = 0;
                    for (index = 0; index <= tmp.Length - 1; index++)
                    {
                        if (tmp[index] == cmp)
                        {
                            retVal = true;
                            break;
                        }
                    }
                }
            }
            return retVal;
        }

        /// <summary>
        /// Reduces a stylesheet path to a class-like name: lowercased, folders removed for either
        /// slash style, last extension cut, spaces and remaining dots turned into underscores.
        /// "~/css/Flex Menu.v2.css" becomes "flex_menu_v2".
        /// </summary>
        private string ParseCssFileName(string styleSheetPath)
        {
            string retVal = styleSheetPath.ToLower();
            int nPos = 0;

            if (retVal.Length > 0)
            {
                nPos = retVal.LastIndexOf("/");
                if ((nPos >= 0) && (nPos < retVal.Length))
                {
                    retVal = retVal.Substring(nPos + 1);
                }
                nPos = retVal.LastIndexOf(@"\");
                if ((nPos >= 0) && (nPos < retVal.Length))
                {
                    retVal = retVal.Substring(nPos + 1);
                }
                nPos = retVal.LastIndexOf(".");
                if ((nPos >= 0))
                {
                    retVal = retVal.Substring(0, nPos);
                }
                retVal = retVal.Replace(" ", "_");
                retVal = retVal.Replace(".", "_");
            }
            return retVal;
        }

        /// <summary>
        /// Re-transforms only when the result string is dirty: with a loaded stylesheet the
        /// processed XML goes through EkXml.XSLTransform, and without one the XML text itself is
        /// returned. Otherwise the previous m_text is reused; errors are logged and give "".
        /// </summary>
        private string GetTransformedMenu()
        {
            string xhtml = "";

            try
            {
                if (IsDirty_resultString())
                {
                    if (m_xsltDoc != null && m_xsltDoc.InnerXml != null && (m_xsltDoc.InnerXml.Length) > 0)
                    {
                        m_text = EkXml.XSLTransform(m_xmlDoc.InnerXml, m_xsltDoc.InnerXml);
                    }
                    else
                    {
                        m_text = m_xmlDoc.InnerXml;
                    }
                }
                xhtml = m_text;
            }
            catch (System.Exception exc)
            {
                EkException.LogException(exc, EventLogEntryType.Error);
            }

            return xhtml;
        }

        /// <summary>
        /// Reads from the ASP.NET cache only at run time with a valid context, a positive interval,
        /// no preview and either an anonymous user or CacheWhenAuthenticated; otherwise it returns
        /// null, which callers treat as a miss.
        /// </summary>
        private object GetCache(string identifier)
        {
            Object returnvalue = null;
            if (RunTime() && Jallavik.Cms.Common.EkFunctions.IsContextValid() && (CacheInterval > 0))
            {
                if (RequestInformation.PreviewMode == false)
                {
                    // The non-short-circuit '|' still evaluates LoggedIn even when
                    // CacheWhenAuthenticated is true; the outcome is the same as with '||'.
                    if ((LoggedIn() == false) | CacheWhenAuthenticated)
                    {
                        returnvalue = HttpContext.Current.Cache.Get(identifier);
                    }
                }
            }
            return returnvalue;
        }

        private bool PutCache(string identifier, Object obj)
        {
            bool returnvalue = false;
            // Storing also requires the ek_CacheControls app setting to be "1"; reads do not check
            // it, so with the setting off every read simply misses.
            if (RunTime() && ConfigurationManager.AppSettings.Count > 0
                    && ConfigurationManager.AppSettings["ek_CacheControls"] == "1"
                    && Jallavik.Cms.Common.EkFunctions.IsContextValid())
            {
                if ((CacheInterval >= 0) && RequestInformation.PreviewMode == false)
                {
                    if ((LoggedIn() == false) | CacheWhenAuthenticated)
                    {
                        // Absolute expiry with no sliding renewal: with an interval of 600 the
                        // entry expires 600 seconds after insertion, however often it is read.
                        HttpContext.Current.Cache.Insert(identifier, obj, null, DateTime.UtcNow.AddSeconds(CacheInterval), System.Web.Caching.Cache.NoSlidingExpiration);
                        returnvalue = true;
                    }
                }
            }
            return returnvalue;
        }


        private bool RunTime()
        {
            return (DesignTime() == false);
        }

        /// <summary>
        /// Any positive user id counts as logged in; the user id also separates cache entries
        /// through UserCacheKey.
        /// </summary>
        private bool LoggedIn()
        {
            return RequestInformation.UserId > 0;
        }

        private string UserCacheKey()
        {
            if (LoggedIn())
            {
                return RequestInformation.UserId.ToString();
            }
            else
            {
                return "0";
            }
        }

        /// <summary>
        /// The markup key adds the full path and query to the XML key, because selection depends on
        /// the URL and each URL can render differently.
        /// </summary>
        private string GetMarkupCacheId()
        {
            if (Jallavik.Cms.Common.EkFunctions.IsContextValid() && HttpContext.Current.Request != null && HttpContext.Current.Request.Url != null)
            {
                return HttpContext.Current.Request.Url.PathAndQuery + "_" + GetXmlCacheId();
            }
            else
            {
                return "nullrequest_" + GetXmlCacheId();
            }
        }

        private string GetMarkupFragmentCacheId(long menuId, long submenuId, string ctrlHashCode, string dspXslt, int depth, bool menuSelected)
        {
            string otherPrefix = ("_" + menuId.ToString() + "_" + submenuId.ToString() + "_" + ctrlHashCode + "_"
                        + dspXslt + "_" + depth.ToString() + "_" + menuSelected.ToString() + "_" + LanguageID + "_"
                        + UserCacheKey());

            if (Jallavik.Cms.Common.EkFunctions.IsContextValid() && HttpContext.Current.Request != null && HttpContext.Current.Request.Url != null)
            {
                return HttpContext.Current.Request.Url.PathAndQuery + otherPrefix;
            }
            else
            {
                return "nullrequest_" + otherPrefix;
            }
        }

        /// <summary>
        /// Every input that shapes the raw XML is part of this key (control hash, menu, language,
        /// user, paths, flags, levels and the no-script link), so cached XML is reused only for an
        /// identical configuration and user.
        /// </summary>
        private string GetXmlCacheId()
        {
            return "FlexMenu_Xml_" + m_ServerControlIdHashCode + "_" + GetMenuId().ToString() + "_" + LanguageID + "_" + UserCacheKey() + "_"
                                          + this.FixRelativePath(this.Stylesheet) + "_" + this.FixRelativePath(this.DisplayXslt) + "_"
                                          + this.GetBoolString(EnableAjax) + "_" + this.GetBoolString(AutoCollapseBranches) + "_"
                                          + this.GetBoolString(StartCollapsed) + "_" + this.GetBoolString(EnableSmartOpen) + "_"
                                          + this.GetBoolString(m_enableMouseOverPopUp) + "_" + this.GetBoolString(m_isSlaveControl) + "_"
                                          + this.StartLevel.ToString() + "_" + this.MenuDepth.ToString() + "_" + this.GetButtonNoScriptLink();
        }

        /// <summary>
        /// Same fields as the XML key without the no-script link, so the fetched menu data is
        /// shared across URLs that differ only in their query.
        /// </summary>
        private string GetMenuDataCacheId()
        {
            return "FlexMenu_MenuData_" + m_ServerControlIdHashCode + "_" + GetMenuId().ToString() + "_" + LanguageID + "_" + UserCacheKey() + "_"
                                          + this.FixRelativePath(this.Stylesheet) + "_" + this.FixRelativePath(this.DisplayXslt) + "_"
                                          + this.GetBoolString(EnableAjax) + "_" + this.GetBoolString(AutoCollapseBranches) + "_"
                                          + this.GetBoolString(StartCollapsed) + "_" + this.GetBoolString(EnableSmartOpen) + "_"
                                          + this.GetBoolString(m_enableMouseOverPopUp) + "_" + this.GetBoolString(m_isSlaveControl) + "_"
                                          + this.StartLevel.ToString() + "_" + this.MenuDepth.ToString();
        }

        /// <summary>
        /// Only the exact value "1" counts as disabled; any other value, or no parameter, leaves
        /// scripting assumed on.
        /// </summary>
        private bool IsClientScriptDisabled()
        {
            bool isDisabled = false;
            if (Jallavik.Cms.Common.EkFunctions.IsContextValid() && HttpContext.Current.Request.QueryString["ekfxmen_noscript"] != null)
            {
                isDisabled = ((HttpContext.Current.Request.QueryString["ekfxmen_noscript"] == "1"));
            }
            return isDisabled;
        }
    }
}
