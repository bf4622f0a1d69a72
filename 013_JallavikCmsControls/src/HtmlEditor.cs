/*
 * Wraps the base eWebEditPro editor control so that it loads a CMS content item by ID and
 * language, works out the workarea, editor and style sheet paths, and writes the CMS scripts and
 * title fields around the editor. At run time, OnPreRender calls EarlyRender to fill the path
 * fields from ContentAPI and SetContentInformation to load the item. RenderBeginTag,
 * RenderContents and RenderEndTag then write output through one cached HtmlEditDisplay, so those
 * fields must be set before the first render call. In the designer, the ContentID, Language and
 * Text setters load content through the CmsConnection connection and show it in a bordered
 * preview. On a postback, rendering is skipped unless m_bRenderOnPostback is set, and getters such
 * as Text and ContentTitle can take their values from the posted form.
 */
namespace Jallavik.Cms.Controls
{
  using System;
  using System.Collections.Generic;
  using System.Configuration;
  using System.Drawing;
  using System.Drawing.Design;
  using System.IO;
  using System.Text;
  using System.Web;
  using System.Web.UI;
  using System.Web.UI.Design;
  using System.ComponentModel;
  using System.ComponentModel.Design;

  using Jallavik.WebEditorNet2;

    /// <summary>Jallavik's proprietary Web editor implemented using an ASP.Net control.</summary>
    [DefaultProperty("ContentID")]
    [ToolboxData("<{0}:HtmlEditor runat=server></{0}:HtmlEditor>")]
    [ToolboxBitmap("HtmlEditor.bmp")]
    [Designer(typeof(HtmlEditDesigner))]
    public class HtmlEditor : Jallavik.WebEditorNet2.eWebEditProEditor
    {
        //Control definitions
        protected const string m_strcCmsEWebEditPro     = "cms_ewebeditpro.js";
        /// <summary>
        /// Prefix that MakeFullPathFromPage replaces with the workarea folder; for example,
        /// "!/x.css" resolves to "/site/workarea/x.css".
        /// </summary>
        protected const string m_strcCmsWorkareaPathSymbol  = "!/";
        /// <summary>
        /// Prefix that MakeFullPathFromPage replaces with the workarea's csslib folder; for
        /// example, "+/main.css" resolves to "/site/workarea/csslib/main.css".
        /// </summary>
        protected const string m_strcCmsCssPathSymbol   = "+/";

        /// <summary>
        /// Array of message strings (Not localized in this control).
        /// </summary>
        protected string[] m_aryStrMessages;

        /// <summary>
        /// Message indexes.
        /// </summary>
        protected enum m_enumMessages
        {
            /// <summary>
            /// Each value is used directly as an index into m_aryStrMessages, so the order here
            /// must match the assignments in InitializeMessages.
            /// </summary>
            emsgNotLoggedIn = 0,
            emsgErrGetContent,
            emsgErrDesignNotSupp, 
            emsgContentTitle,
        }

        /// <summary>
        /// Set from m_strOperationalValue in the constructor and passed to GetEditorVariablev2_0 in
        /// EarlyRender.
        /// </summary>
        protected string m_strType              = "";
        protected string m_strOperationalValue  = "update";
        /// <summary>
        /// Filled by EarlyRender as the workarea path plus "ewebeditpro/" with a trailing slash;
        /// relative translation files are joined onto it.
        /// </summary>
        protected string m_strEditorPath        = "";
        /// <summary>
        /// Overwritten by EarlyRender with ContentAPI's site path unless Path was set to a
        /// non-empty value.
        /// </summary>
        protected string m_strSitePath          = "";
        /// <summary>
        /// Set by EarlyRender from Page.ResolveUrl("."); MakeFullPathFromPage uses it as the base
        /// for plain relative style sheet names, falling back to the site path when it is empty.
        /// </summary>
        protected string m_strTemplatePath      = "";
        /// <summary>
        /// Editor variable text returned by GetEditorVariablev2_0 in EarlyRender and handed to
        /// HtmlEditDisplay.
        /// </summary>
        protected string m_eVar                 = "";

        /// <summary>
        /// Page mode flag.
        /// </summary>
        protected bool m_bPassiveMode       = false;

        /// <summary>
        /// Have been drawn flag.
        /// Used with ContentID property.
        /// </summary>
        protected bool m_bContentDrawn      = false;

        /// <summary>
        /// Is content being changed manually?
        /// (Influences design-time display if content entered directly.)
        /// </summary>
        protected bool m_bTextManuallySet = false;

        /// <summary>
        /// Path manually changed?
        /// </summary>
        protected bool m_bPathManuallySet = false;

        /// <summary>
        /// Edit with check
        /// </summary>
        protected bool m_bEditWithCheckout = true;

        /// <summary>
        /// ID of the content to edit.
        /// </summary>
        protected long m_iContentId = 0;

        /// <summary>
        /// ID of the content to edit when designTime request.
        /// </summary>
        protected long m_iMsgContentId = 0;

        /// <summary>
        /// Render the editor on postback?
        /// </summary>
        protected bool m_bRenderOnPostback;

        /// <summary>
        /// Where to save the content as.
        /// </summary>
        protected long m_iContentSaveAsId   = 0;

        /// <summary>
        /// Content folder id.
        /// </summary>
        protected long m_iFolderID = 0;

        /// <summary>
        /// Folder has specific XML template.
        /// </summary>
        protected bool m_bFolderHasXMLTemplate = false;

        /// <summary>Show the CMS Toolbar commands?</summary>
        protected bool m_bShowCMSToolbar = true;

        /// <summary>Is content type Form.</summary>
        protected bool m_bIsFormDesign = false;

        /// <summary>Is archived</summary>
        protected bool m_bArchived = false;

        /// <summary>Determines whether to show title edit form or not</summary>
        protected bool m_bShowTitle=true;

    /// <summary>
    /// Built once by CreateEditDisplay and reused for every later render call on this instance.
    /// </summary>
    private HtmlEditDisplay m_objHtmlClientDisplay;

        /// <summary>
        /// Content retrieval SOAP server connection.
        /// </summary>
        protected CmsConnection m_objSiteConnection = new CmsConnection();

        /// <summary>
        /// HTML input line.
        /// </summary>
        protected string m_strHtml = "";

        /// <summary>
        /// Content path on site.
        /// </summary>
        protected string m_strContentPath = "";

        /// <summary>
        /// Type of content being editted.
        /// </summary>
        protected string m_strContentType = "";

        /// <summary>
        /// Workarea path.
        /// </summary>
        protected string m_strWorkareaPath = "";

        /// <summary>
        /// Default language, always in effect.
        /// </summary>
        protected int m_iSysDefaultLangID = 1033;

        /// <summary>
        /// Current language ID.
        /// </summary>
        protected int m_iLanguageID = 1033;

        /// <summary>
        /// Specify a custom localization file.
        /// </summary>
        protected string m_strTranslationFile = "";

        /// <summary>
        /// Should upload capabilities be enabled?
        /// </summary>
        protected bool m_bEnableUpload = true;

        /// <summary>
        /// Javascript function to call on reset of the toolbar
        /// </summary>
        protected string m_strToolbarReset = "";

        /// <summary>
        /// Javascript function to call when the editor is ready to start.
        /// </summary>
        protected string m_strEditorReady = "";

        /// <summary>
        /// Style sheet for the edited content.
        /// </summary>
        protected string m_strStyleSheet = "";

        /// <summary>
        /// What is the toolbar supposed to show?
        /// </summary>
        protected string m_strToolbarLevel = "Default";

        /// <summary>
        /// Include the content info found in the database?
        /// </summary>
        protected bool m_bIncludeContentInfo = true;

        /// <summary>
        /// Should "safe" encoding render?
        /// </summary>
        protected bool m_bSafeEncode = true;

        /// <summary>
        /// Initial title of the edited content.
        /// </summary>
        protected string m_strContentTitle = "";

        /// <summary>
        /// Action line.
        /// </summary>
        protected string m_strContentAction = "";

        /// <summary>
        /// Matches the default branch of WorkareaMode: the container is rendered, call parameters
        /// are reset, and the CMS script file is the main include.
        /// </summary>
        public HtmlEditor()
        {
            RenderContainer         = true;
            CallParametersReset     = true;
            JavaScriptMainInclude   = m_strcCmsEWebEditPro;
            MaxSegmentSize          = 65000;
            // Starts in the "update" operation; this value is passed to GetEditorVariablev2_0 when
            // EarlyRender runs.
            m_strType               = m_strOperationalValue;
            PassiveDesignRender     = true;
            // Must run before any setter that can call RetrieveMessage; otherwise messages come
            // back as empty strings.
            InitializeMessages();
        }

        /// <summary>
        /// CMS Content ID w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(true), 
            Editor(typeof(ContentBlockUITypeEditor), typeof(UITypeEditor)), 
            DefaultValue(0), 
            Description("The CMS ID of the content to load.")
        ]
        public long ContentID
        {
            set
            {
                // Keeps the last non-zero ID so that the load-failure message in
                // SetContentInformation can name it even after the ID is cleared.
                if (value != 0) m_iMsgContentId = value;

                // Redraws only when the ID changes or nothing has been drawn yet. At run time,
                // while m_iContentId is still 0, UseManualySetHtmlText returns true, so
                // DisplaySelectedContent only records the ID, and the real load happens in
                // OnPreRender.
                if (value != m_iContentId || !m_bContentDrawn)
                {
                    if (DisplaySelectedContent (value, m_iLanguageID))
                    {
                        // The stored ID changes only when the display succeeded. A failed CMS
                        // load, which happens only when logged in with a non-zero ID, leaves the
                        // previous ID in place.
                        m_iContentId = value;
                    }
                }
            }
            get
            {
                return m_iContentId;
            }
        }

        /// <summary>
        /// CMS Content's language w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(true), 
            DefaultValue(1033), 
            Description("The Lanugage of the content to load."),
            Editor(typeof(SelectLanguageIDTypeEditor), typeof(UITypeEditor))
        ]
        public int Language
        {
            set
            {
                // Follows the same rule as ContentID: the language is reloaded when it changes or
                // when nothing has been drawn, and it is stored only when DisplaySelectedContent
                // reports success.
                if (((long)value) != ((long)m_iLanguageID) || !m_bContentDrawn)
                {
                    if (DisplaySelectedContent (m_iContentId, value))
                    {
                        m_iLanguageID = value;
                    }
                }
            }
            get
            {
                return m_iLanguageID;
            }
        }
        /// <summary>
        /// CMS Content's edit title w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("The title of the content.")
        ]
        public string ContentTitle
        {
            set
            {
                // Stored as given. The getter may replace it with a posted form value when it is
                // empty on a postback, and SetContentInformation replaces it with the CMS title
                // when content loads.
                m_strContentTitle = value;
            }
            get
            {
                // Returns the field, or on a postback with an empty field, the posted ContentTitle
                // value, which is then kept in the field.
                return RetrieveContentTitle();
            }
        }

        /// <summary>
        /// CMS Content's post action w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(false), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("The action to perform with the content.")
        ]
        public string ContentAction
        {
            set
            {
                // Read back through RetrieveContentAction, which can replace an empty value with
                // the posted "Action" field.
                m_strContentAction = value;
            }
            get
            {
                return RetrieveContentAction();
            }
        }

        /// <summary>
        /// CMS Content's style sheet w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("The stylesheet to use for the edited content.")
        ]
        public string StyleSheet
        {
            set
            {
                // Kept as written; OnPreRender turns a non-empty value into a full path with
                // MakeFullPathFromPage before passing it to the base control.
                m_strStyleSheet = value;
            }
            get
            {
                return m_strStyleSheet;
            }
        }
        /// <summary>
        /// CMS Content's translation file w/o Property Binding and Editor
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("What file to use for translations.")
        ]
        public string TranslationFile
        {
            set
            {
                // Applied at render time by AssignEditorTranslationFile, which trims it and treats
                // it as either absolute or relative to the editor folder.
                m_strTranslationFile = value;
            }
            get
            {
                return m_strTranslationFile;
            }
        }

        /// <summary>
        /// Safe encode flag.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(true), 
            Description("Set to True to encode the HTML content.")
        ]
        public bool SafeEncode
        {
            set
            {
                // Controls both the HtmlDecode of posted text in RetrievePostedContent and whether
                // RenderContents adds the encode-on-save script.
                m_bSafeEncode = value;
            }
            get
            {
                // RetrieveSafeEncoding always passes m_bSafeEncode as "True" or "False", which is
                // never empty, so the result follows this field rather than a posted value.
                return RetrieveSafeEncoding();
            }
        }


        /// <summary>
        /// Content text w/o Property Binding, Editor, and default stored in m_strHtml
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("The HTML text being edited.")
        ]
        public string Text 
        {
             set 
            {
                // Three cases: non-empty text overrides CMS content, empty text drops the override
                // and reloads the current ID, and null clears the text without reloading.
                if (null != value)
                {
                    if (value.Length > 0) 
                    {
                        m_strHtml = value;
                        // Show in design mode with designtime render
                        if (DesignMode)
                        {
                            // In the designer the base text shows the bordered preview, while
                            // m_strHtml keeps the raw HTML.
                            base.Text = DesignTimeDisplay();
                        }
                        else
                        {
                            base.Text = value;
                        }

                        // Setting this flag makes UseManualySetHtmlText return true, so later
                        // ContentID or Language changes keep this text instead of loading from the
                        // CMS.
                        m_bTextManuallySet = true;
                    }
                    else 
                    {
                        m_strHtml   = "";
                        base.Text   = "";

                        // Reassigning the saved ID after clearing m_iContentId and m_bContentDrawn
                        // forces the ContentID setter past its change check, so the CMS content is
                        // loaded again.
                        if (0 != m_iContentId) 
                        {
                            long lngTmpId = m_iContentId;
                            m_iContentId        = 0;
                            m_bContentDrawn     = false;
                            // Cleared before the reassignment so that DisplaySelectedContent does
                            // not take the manual-text branch.
                            m_bTextManuallySet  = false;
                            ContentID           = lngTmpId;
                        }
                    }
                }
                else
                {
                    m_strHtml   = "";
                    base.Text   = "";

                    // Unlike the empty-string case, null does not trigger a reload of the current
                    // content ID.
                    m_bTextManuallySet  = false;
                }
            }

            get 
            {
                if (DesignMode)
                {
                    // Design time returns the raw HTML, not the preview markup stored in
                    // base.Text.
                    return m_strHtml;
                }
                else
                {
                    // At run time the text comes from the base control and is HTML-decoded on a
                    // postback when encoding is on.
                    return RetrievePostedContent();
                }
            }
        }

        /// <summary>
        /// Web site path for the CMS editor control.
        /// </summary>
        [
            Bindable(true), 
            Browsable(false), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(true), 
            DefaultValue(""), 
            Description("The path to the site that contains this control.")
        ]
        public string Path
        {
            set
            {
                // An empty value only clears the manual flag and leaves the old path; EarlyRender
                // then replaces it with ContentAPI's site path.
                if (value.Length != 0)
                {
                    m_strSitePath = value;
                    // While this flag is set and the path is non-empty, EarlyRender keeps this
                    // value instead of ContentAPI's site path.
                    m_bPathManuallySet = true;
                }
                else
                {
                    m_bPathManuallySet = false;
                }
            }
            get
            {
                return m_strSitePath;
            }
        }

        /// <summary>
        /// Preferred editor type.
        /// </summary>
        [
            Bindable(true), 
            Browsable(false), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(true), 
            DefaultValue(""), 
            Description("The path to the site that contains this control.")
        ]
        public string PreferredType
        {
            set
            {
                // "section" is ignored in any letter case; other values are stored lower-cased, so
                // "ActiveX" becomes "activex".
                if ("section" != value.ToLower()) {
                    base.PreferredType = value.ToLower();
                }
            }
            get
            {
                return base.PreferredType;
            }
        }

        /// <summary>
        /// Allow upload flag.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(true), 
            Description("Allows the user to upload images and linked files.")
        ]
        public bool EnableUpload
        {
            set
            {
                m_bEnableUpload = value;
            }
            get
            {
                return m_bEnableUpload;
            }
        }

        /// <summary>
        /// Editable title
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(true), 
            Description("Set to True to show the content title for edit.")
        ]
        public bool ShowTitle
        {
            set
            {
                m_bShowTitle = value;
            }
            get
            {
                return m_bShowTitle;
            }
        }

        /// <summary>
        /// CMS JavaScript function to run when toolbar reset called.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("Specifies the JavaScript function to run when the toolbar is reset.")
        ]
        public string ToolbarResetCall
        {
            set
            {
                m_strToolbarReset = value;
            }
            get
            {
                return m_strToolbarReset;
            }
        }

        /// <summary>
        /// CMS JavaScript function to run when the editor is ready.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("Specifies the JavaScript function to run when the editor is ready to start processing commands.")
        ]
        public string EditorReadyCall
        {
            set
            {
                m_strEditorReady = value;
            }
            get
            {
                return m_strEditorReady;
            }
        }

        /// <summary>
        /// Toolbar level setting.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            TypeConverter(typeof(HtmlEditToolbarLvlTypeConverter)), 
            DefaultValue("Default"), 
            Description("Specifies the level of toolbar feature set offered to the user.")
        ]
        public string ToolbarLevel
        {
            set
            {
                // Matched case-insensitively by AssignEditorConfig; "custom" or an unknown value
                // leaves the base Config unchanged.
                m_strToolbarLevel = value;
            }
            get
            {
                return m_strToolbarLevel;
            }
        }

        /// <summary>
        /// CMS Content type w/o Property Binding, Editor, and default from RetreiveContentType()
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("The type of content selected.")
        ]
        public string ContentType
        {
            set
            {
                m_strContentType = value;
            }
            get
            {
                // Returns the type set by SetContentInformation ("HTML", "Form" or empty), or on a
                // postback with an empty value, the posted ContentType field.
                return RetrieveContentType();
            }
        }

        /// <summary>
        /// Archived flag of the selected content.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(""), 
            Description("Is the content selected archived.")
        ]
        public bool Archived
        {
            get
            {
                // Set only by SetContentInformation, for the archived content and archived form
                // types.
                return m_bArchived;
            }
        }

        /// <summary>
        /// Show CMS Toolbar flag.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(true), 
            Description("Show CMS commands in the toolbar.")
        ]
        public bool ShowCMSToolbar
        {
            set
            {
                m_bShowCMSToolbar = value;
            }
            get
            {
                return m_bShowCMSToolbar;
            }
        }

        /// <summary>
        /// Include additional information in the display.
        /// </summary>
        [
            Bindable(true), 
            Browsable(true), 
            DesignOnly(false), 
            Category("Jallavik"), 
            NotifyParentProperty(true), 
            ParenthesizePropertyName(false), 
            DefaultValue(true), 
            Description("Include the content information read from the database.")
        ]
        public bool IncludeContentInfo
        {
            set
            {
                // Passed once into the cached HtmlEditDisplay, so it must be set before the first
                // render.
                m_bIncludeContentInfo = value;
            }
            get
            {
                return m_bIncludeContentInfo;
            }
        }

        /// <summary>
        /// Flag showing whether the localhost login has been success.
        /// </summary>
        [
            Browsable(true), 
            DesignOnly(true), 
            Bindable(true), 
            Category("Jallavik Authentication"), 
            Editor(typeof(LoginUITypeEditor), typeof(UITypeEditor)), 
            DefaultValue(false), 
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), 
            Description("DESIGN TIME ONLY: Used to indicate to a user that they are logged in, and permits them to login through a login dialog in VisualStudio.NET.")
        ]
        public string Authenticated
        {
            get
            {
                // Returned as text, so the property grid shows "True" or "False".
                bool auth = LoginDialog.Authenticated;
                return (auth.ToString());
            }
        }

        /// <summary>
        /// Virtual site Path of the CMS server API.
        /// </summary>
        [
            Browsable(true), 
            DesignOnly(true), 
            Bindable(true), 
            Category("Jallavik Authentication"), 
            DefaultValue(""), 
            DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), 
            Editor(typeof(SelectWSUITypeEditor), typeof(UITypeEditor)), 
            Description("DESIGN TIME ONLY: Used to find the web service required to access the CMS in Design Time.")
        ]
        public string CmsSitePath
        {
            get
            {
                // CmsConnection keeps the site path through static calls, so loading it here from
                // the "WSPath" app setting applies to every CmsConnection, not just this
                // control's.
                if (CmsConnection.GetSitePath() == null || CmsConnection.GetSitePath().Equals(string.Empty)) {
                    CmsConnection.SetSitePath(GetSiteAppSetting("WSPath"));
                }
                return CmsConnection.GetSitePath();
            }
            set
            {
                // Writes the shared static path; SiteConnection copies CmsSitePath back into it on
                // each access.
                CmsConnection.SetSitePath(value);
            }
        }

        /// <summary>
        /// Flag showing whether the localhost login has been success.
        /// </summary>
        [
            Browsable(true), 
            DesignOnly(true), 
            Bindable(true), 
            Category("Jallavik Authentication"), 
            DefaultValue(false), 
            Description("DESIGN TIME ONLY: Read only property that displays whether the user is currently logged into the CMS site.")
        ]
        public bool IsLoggedIn
        {
            get
            {
                // The designer uses the login dialog's state, while a running page asks the SOAP
                // connection.
                if (DesignMode)
                {
                    return LoginDialog.Authenticated;
                }
                else
                {
                    return SiteConnection.IsLoggedIn();
                }
            }
        }

        /// <summary>
        /// Single signon login name.
        /// </summary>
        [
            Browsable(true), 
            DesignOnly(true), 
            Bindable(true), 
            Category("Jallavik Authentication"), 
            DefaultValue(""), 
            Description("DESIGN TIME ONLY: Read only property which displays the validated login name for the CMS site.")
        ]
        public string loggedInUserName
        {
            get
            {
                // Goes through SiteConnection, which also refreshes the connection's language and
                // site path before the call.
                return SiteConnection.UserName();
            }
        }

        /// <summary>
        /// Single signon user ID.
        /// </summary>
        [
            Browsable(true), 
            DesignOnly(true), 
            Bindable(true), 
            Category("Jallavik Authentication"), 
            DefaultValue(0), 
            Description("DESIGN TIME ONLY: Read only property which displays the validated user ID for the CMS site.")
        ]
        public long loggedInUserID
        {
            get
            {
                return SiteConnection.UserID();
            }
        }



        ///<summary>
        /// Access to the CmsConnection
        ///</summary>
        private CmsConnection SiteConnection
        {
            get
            {
                // Recreates the connection if SiteConnection was set to null.
                if (null == m_objSiteConnection)
                {
                    m_objSiteConnection = new CmsConnection();
                }

                // Copied on every access so that calls made after a Language change use the new
                // language.
                m_objSiteConnection.LanguageID = m_iLanguageID;
                // Reading CmsSitePath can load the path from config, so this keeps the shared
                // static path in line with the configured one.
                if (CmsConnection.GetSitePath() != CmsSitePath)
                {
                    CmsConnection.SetSitePath(CmsSitePath);
                }

                return m_objSiteConnection;
            }

            set
            {
                m_objSiteConnection = value;
            }
        }

        /// <summary>
        /// stringWriter for caching HTML
        /// </summary>
        public string ToString()
        {
            // Renders as the first control on the page, which resets the base string render state
            // before output.
            return ToString(true);
        }

        public string ToString(bool IsFirstControl)
        {
            try
            {
                // Output goes into a StringBuilder instead of the page, so the editor markup can
                // be returned as a string.
                StringBuilder sb = new StringBuilder();
                System.IO.StringWriter sWriter = new StringWriter(sb);
                HtmlTextWriter outputWriter = new HtmlTextWriter(sWriter);
                if (IsFirstControl)
                {
                    // ResetStringRender is called only for the first control in a series, so
                    // controls rendered later as strings keep the state set by the first.
                    ResetStringRender();
                }
                //base control overrides
                EventArgs e = new EventArgs();
                // OnPreRender runs here because no page life cycle drives this path; it loads
                // paths and content before the render steps below.
                OnPreRender(e);
                // This turns off the container for this instance, and the setting stays in effect
                // for any later render.
                RenderContainer = false;
                // Begin tag, contents and end tag run in the same order as a normal control
                // render, so each method's postback and passive checks behave the same way.
                RenderBeginTag(outputWriter);
                RenderContents(outputWriter);
                RenderEndTag(outputWriter);
                // Editor base render ends here. 

                return sb.ToString();
            }
            catch (Exception exc)
            {
                // Any exception becomes a red HTML block holding the exception text instead of
                // propagating. This includes the exception from VerifyRenderingInServerForm, which
                // RenderContents calls outside its own try.
                return ("<hr /><p style=\"color:red\">Error generating HtmlEditor content.<br />" + exc.ToString() + "</p><hr />");
            }
        }

        /// <summary>
        /// Threat the control according to the mode.
        /// Call from code behind in the page when needed.
        /// </summary>
        /// <param name="iMode">Valid mode setting.</param>
        public void WorkareaMode(int iMode)
        {
            // Mode 2 is passive, mode 1 is active without a container or main script include, and
            // any other value restores the constructor's standalone settings.
            switch (iMode)
            {
                case 2:
                    // In passive mode, RenderBeginTag and RenderContents skip the global
                    // variables, editor scripts, CMS fields and encode script, and leave only the
                    // base editor output.
                    m_bPassiveMode = true;
                    RenderContainer = false;
                    CallParametersReset = false;
                    JavaScriptMainInclude = "";
                    MaxSegmentSize = 65000;
                    break;

                case 1:
                    m_bPassiveMode = false;
                    RenderContainer = false;
                    CallParametersReset = false;
                    JavaScriptMainInclude = "";
                    MaxSegmentSize = 65000;
                    break;

                // Same settings as the constructor: the container is rendered, parameters are
                // reset, and the CMS script file is included.
                default:
                    m_bPassiveMode = false;
                    RenderContainer = true;
                    CallParametersReset = true;
                    JavaScriptMainInclude = m_strcCmsEWebEditPro;
                    MaxSegmentSize = 65000;
                    break;
            }

            return;
        }

        /// <summary>
        /// Execute content tasks.
        /// </summary>
        public string ExecuteContentAction()
        {
            return "";
        }

        /// <summary>
        /// Reset render based on userControl parameter.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            // Skipped in the designer and on postbacks unless m_bRenderOnPostback is set; in those
            // cases no paths or content are loaded for this render.
            if (!DesignMode && AllowEditorRender())
            {
                // Must run before SetContentInformation and the style sheet step, because it fills
                // the workarea, editor and template paths that both rely on.
                EarlyRender();
                // Loads title, type, folder, path and HTML for the current ID and language into
                // the fields read later by CreateEditDisplay and the render methods.
                SetContentInformation(m_iContentId, m_iLanguageID);
                if (m_strStyleSheet.Length != 0) {
                    // For example, "+/main.css" becomes "/site/workarea/csslib/main.css" before
                    // the base control receives it.
                    base.StyleSheet = MakeFullPathFromPage(m_strStyleSheet);
                }
                base.OnPreRender(e);
            }
        }
        
        /// <summary>
        /// Start rendering the display.
        /// </summary>
        /// <param name="output">HTML output.</param>
        public override void RenderBeginTag(HtmlTextWriter output)
        {
            try
            {
                // The designer always gets the base tag, while run time follows the same postback
                // rule as OnPreRender.
                if (DesignMode)
                {
                    base.RenderBeginTag(output);
                }
                else
                {
                    if (AllowEditorRender())
                    {
                        if (!m_bPassiveMode)
                        {
                            // This is usually the first call to CreateEditDisplay, so the paths
                            // and content fields loaded in OnPreRender are captured in the cached
                            // display here.
                            HtmlEditDisplay dspEditor   = CreateEditDisplay();
                            output.Write(dspEditor.RenderGlobalVariables());
                            
                            // Puts the loaded content into the base control, since at run time the
                            // ContentID setter may not have set base.Text.
                            base.Text = m_strHtml;
                        }

                        // Emitted only when rendering is allowed, matching the check in
                        // RenderEndTag so that the tags stay paired.
                        base.RenderBeginTag(output);
                    }
                }
            }
            catch (Exception exc)
            {
                output.Write("<hr /><p style=\"color:red\">Error generating HtmlEditor content.<br />" + exc.ToString() + "</p><hr />");
            }
        }

        /// <summary>
        /// End rendering the display.
        /// </summary>
        /// <param name="output">HTML output.</param>
        protected override void RenderContents(HtmlTextWriter output)
        {
            if (this.Page != null) {
                // Called before the try block, so when the control is outside a server form its
                // exception is not turned into the red error block here.
                this.Page.VerifyRenderingInServerForm(this);
            }
            try
            {
                if (DesignMode)
                {
                    // The designer shows the bordered preview built from m_strHtml instead of the
                    // live editor.
                    output.Write(DesignTimeDisplay());
                }
                else
                {
                    if (AllowEditorRender())
                    {
                        // Stays null in passive mode; the encode step below is also guarded by the
                        // passive check, so it is never used while null.
                        HtmlEditDisplay dspEditor   = null;
                        if (!m_bPassiveMode)
                        {
                            // Config and locale must be assigned before the base editor writes its
                            // own contents below.
                            AssignEditorConfig(m_strToolbarLevel);
                            AssignEditorTranslationFile();
                            dspEditor               = CreateEditDisplay();

                            // The script pieces are written in a fixed order: opening, base setup
                            // with translation file and toolbar flag, selection using the system
                            // default language, then closing.
                            output.Write(dspEditor.BeginJavaScript  (m_iContentId, m_iLanguageID));
                            output.Write(dspEditor.BaseJavaScript   (m_strTranslationFile, m_bShowCMSToolbar));
                            output.Write(dspEditor.SelectedJavaScript(m_iSysDefaultLangID));
                            output.Write(dspEditor.EndJavaScript    ());
                            // Writes the title field after the scripts, using the value from the
                            // ContentTitle getter and the "Content Title:" label.
                            output.Write(dspEditor.RenderCMSFields(ContentTitle, RetrieveMessage(m_enumMessages.emsgContentTitle), m_bShowTitle));

                        }

                        // The base editor markup comes after the CMS script and fields, and before
                        // the encode-on-save script.
                        base.RenderContents(output);

                        if (!m_bPassiveMode && m_bSafeEncode)
                        {
                            // Added after the editor so that the script can encode the content on
                            // save when SafeEncode is on.
                            output.Write(dspEditor.EncodeOnSaveJavaScript(true));
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                output.Write("<hr /><p style=\"color:red\">Error generating HtmlEditor content.<br />" + exc.ToString() + "</p><hr />");
            }
        }

        /// <summary>
        /// Stop rendering the display.
        /// </summary>
        /// <param name="output">HTML output.</param>
        public override void RenderEndTag(HtmlTextWriter output)
        {
            if (DesignMode)
            {
                base.RenderEndTag(output);
            }
            else
            {
                // Uses the same postback rule as RenderBeginTag so that an end tag is written only
                // when a begin tag was.
                if (AllowEditorRender())
                {
                    base.RenderEndTag(output);
                }
            }
        }

        
        /// <summary>
        /// Sets the control details and the content text.
        /// </summary>
        /// <returns>success</returns> 
        private bool DisplaySelectedContent (long iValue, int iLang)
        {
            bool bRetVal = false;
            // When manual text applies (in the designer when Text was set; at run time also while
            // the stored ID is 0), the call reports success without loading anything.
            if (UseManualySetHtmlText())
            {
                bRetVal = true;
            }
            else if (0 != iValue && this.IsLoggedIn)
            {
                if (SetContentInformation (iValue, iLang))
                {
                    bRetVal = true;
                    // Marked drawn only after a successful load, so a failed load lets the next
                    // ContentID or Language assignment try again.
                    m_bContentDrawn = true;
                    // DisplayContent ignores its argument at run time and uses m_strHtml, which
                    // SetContentInformation has just filled.
                    DisplayContent (m_strHtml);
                }
            }
            else
            {
                System.Text.StringBuilder sbResult = new System.Text.StringBuilder();
                // For example, ID 42 in language 1033 produces a heading, "Edit content with ID =
                // 42.", "In the Language ID = 1033." and the not-logged-in message.
                if (0 != iValue)
                {
                    sbResult.Append("<h2>Jallavik CMS400 HTML Editor</h2>");
                    sbResult.Append("<p>Edit content with ID = ");
                    sbResult.Append(iValue.ToString());
                    sbResult.Append(".</p>");
                    sbResult.Append("<p>In the Language ID = ");
                    sbResult.Append(LangugeDescription(iLang));
                    sbResult.Append(".</p>");
                    sbResult.Append("<p>");
                    sbResult.Append(RetrieveMessage(m_enumMessages.emsgNotLoggedIn));
                    sbResult.Append("</p>");
                }
                else if (base.Text.Length == 0)
                {
                    sbResult.Append("<h2>Jallavik CMS400 HTML Editor</h2>");
                }
                else
                {
                    // With ID 0 and existing base text, that text is kept as the display.
                    sbResult.Append(base.Text);
                }

                // Only the designer shows this placeholder; at run time DisplayContent writes
                // m_strHtml to the base text instead.
                DisplayContent(sbResult.ToString());
                // The placeholder path always reports success, so the caller stores the new ID or
                // language even though nothing was loaded.
                bRetVal = true;
            }

            return bRetVal;
        }

        /// <summary>
        /// Displays the content according to the mode.
        /// </summary>
        /// <param name="strContent">Selected content.</param>
        private void DisplayContent(string strContent)
        {
            if (DesignMode)
            {
                // Design mode keeps the raw HTML in m_strHtml and shows it wrapped in the preview
                // frame.
                m_strHtml   = strContent;
                base.Text   = DesignTimeDisplay();
            }
            else
            {
                // Run time uses m_strHtml directly; the placeholder text passed in is not shown.
                base.Text = m_strHtml;
            }
        }

        /// <summary>
        /// Configures the control for designer layout.
        /// </summary>
        private string DesignTimeDisplay()
        {
            StringBuilder html = new StringBuilder();
            html.Append("<div style='border:lightblue inset 2px;overflow:hidden;width:100%;height:100%'>");
            html.Append("<div style=\"border:blue 1px; background:lightblue; width:100%; text-align:center\">Jallavik CMS400 HTML Editor</div>");
            // With no HTML, only the title bar inside the frame is shown.
            if (m_strHtml.Length > 0)
            {
                html.Append(m_strHtml);
            }
            html.Append("</div>");
            return html.ToString();
        }

        /// <summary>
        /// Assignment.
        /// </summary>
        /// <param name="strLevel"></param>
        /// <returns></returns> 
        private void AssignEditorConfig(string strLevel)
        {
            // Lower-cased so that "Reduced" and "reduced" select the same case.
            string strAssign    = strLevel.ToLower();
            string strIntf      = "";
            string strConfig    = "";

            string strCmsInterfaceToolbar = "";
            if (m_bShowCMSToolbar) {
                // Appended to most interface strings; the "none" and "calendar" levels never carry
                // it.
                strCmsInterfaceToolbar = "&extui=cms";
            }
            
            if (m_strWorkareaPath.Length == 0) {
                // Fills m_strWorkareaPath when this runs before OnPreRender, so the config URL
                // does not start from an empty folder.
                EarlyRender();
            }
            // For example, workarea "/site/workarea" gives
            // "/site/workarea/ewebeditpro/cms_config.aspx".
            strConfig = CatPath(m_strWorkareaPath, "ewebeditpro/cms_config.aspx", false);
            switch (strAssign) {
                case "none":
                {
                    strIntf = "?InterfaceName=none&mode=wysiwyg";
                    break;
                }

                case "reduced":
                {
                    // For example, with the CMS toolbar on, the final Config is
                    // ".../cms_config.aspx?InterfaceName=minimal&mode=wysiwyg&extui=cms".
                    strIntf = "?InterfaceName=minimal&mode=wysiwyg" + strCmsInterfaceToolbar;
                    break;
                }

                case "forum":
                {
                    strIntf = "?InterfaceName=minimal&mode=forum" + strCmsInterfaceToolbar;
                    break;
                }

                case "default":
                {
                    // The "default" level depends on the loaded item: a folder XML template
                    // selects data entry, a form item selects form design, and anything else
                    // selects plain wysiwyg.
                    if (m_bFolderHasXMLTemplate) {
                        //Content XML designed areas
                        base.XmlInfo = CatPath(m_strWorkareaPath, "ewebeditpro/cms_xmlconfig.aspx", false);
                        strIntf = "?mode=dataentry&nosrc=1" + strCmsInterfaceToolbar;
                    } else if (m_bIsFormDesign) {
                        // XmlInfo is cleared so that a value left from an earlier data-entry or
                        // data-design setup does not carry over.
                        base.XmlInfo = "";
                        strIntf     = "?mode=formdesign" + strCmsInterfaceToolbar;
                    } else {
                        base.XmlInfo = "";
                        strIntf     = "?mode=wysiwyg" + strCmsInterfaceToolbar;
                    }
                    break;
                }

                case "datadesigner":
                {
                    //Content design
                    base.XmlInfo = CatPath(m_strWorkareaPath, "ewebeditpro/cms_xmlconfig.aspx", false);
                    strIntf = "?mode=datadesign" + strCmsInterfaceToolbar;
                    break;
                }

                case "dataentry":
                {
                    base.XmlInfo = CatPath(m_strWorkareaPath, "ewebeditpro/cms_xmlconfig.aspx", false);
                    strIntf = "?mode=dataentry&nosrc=1" + strCmsInterfaceToolbar;
                    break;
                }

                case "calendar":
                {
                    //Calendar display
                    strIntf = "?InterfaceName=calendar&mode=wysiwyg";
                    break;
                }

                case "formdesign":
                {
                    strIntf = "?mode=formdesign" + strCmsInterfaceToolbar;
                    break;
                }

                case "xsltdesign":
                {
                    strIntf = "?mode=xsltdesign" + strCmsInterfaceToolbar;
                    break;
                }

                case "full":
                {
                    //Full featured
                    base.XmlInfo = "";
                    // Same interface string as a plain "default" item, and XmlInfo is always
                    // cleared.
                    strIntf = "?mode=wysiwyg" + strCmsInterfaceToolbar;
                    break;
                }

                case "custom":
                default:
                {
                    // Returning here skips the Config assignment, so a "custom" or unrecognised
                    // level keeps whatever Config the base control already holds.
                    return;
                }
            }
            // The query string is appended to the config page path, for example
            // ".../cms_config.aspx?mode=formdesign&extui=cms".
            strConfig = strConfig + strIntf;
            base.Config = strConfig;
        }

        /// <summary>
        /// Assignment.
        /// </summary>
        /// <returns></returns>
        private void AssignEditorTranslationFile()
        {
            // An empty translation file leaves the base Locale unchanged.
            if (m_strTranslationFile.Length > 0)
            {
                m_strTranslationFile    = m_strTranslationFile.Trim();
                // Absolute means starting with "/" or "\", or containing "://" after the first
                // character; such a value is used unchanged.
                if ((m_strTranslationFile.StartsWith("/")) 
                    || (m_strTranslationFile.StartsWith("\\")) 
                    || (0 < m_strTranslationFile.IndexOf("://")))
                {
                    base.Locale         = m_strTranslationFile;
                }
                else
                {
                    // For example, "lang.xml" with editor path "/site/workarea/ewebeditpro/"
                    // becomes "/site/workarea/ewebeditpro/lang.xml".
                    base.Locale         = CatPath (m_strEditorPath, m_strTranslationFile, false);
                }
            }
        }
        
        /// <summary>
        /// Content path translations.
        /// </summary>
        /// <returns></returns>
        private string FindWorkareaLoc()
        {
            string  strRetVal   = m_strWorkareaPath.Trim();
            // Runs EarlyRender when the workarea path has not been filled yet, for example when a
            // path is needed before OnPreRender.
            if (0 == strRetVal.Length)
            {
                EarlyRender();
                strRetVal       = m_strWorkareaPath.Trim();
            }
            // Adds a trailing slash only when one is missing: "/site/workarea" becomes
            // "/site/workarea/", and an empty path stays empty.
            if (0 < strRetVal.Length && strRetVal.LastIndexOf('/') != (strRetVal.Length - 1))
            {
                strRetVal       += "/";
            }

            return strRetVal;
        }

        /// <summary>
        /// Always render to access path site information.
        /// </summary>
        private void EarlyRender()
        {
            // Used as the editor-variable ID when no content ID is set; a non-zero content ID
            // replaces it.
            long lEVarContent   = 9899; //Usually "content";
            if (0 != m_iContentId)
            {
                lEVarContent    = m_iContentId;
            }
            try
            {
                ContentAPI objAPI   = new ContentAPI();
                Content.EkContent objContent    = objAPI.EkContentRef;
                // The operation type from m_strType is passed along with the ID to get the editor
                // variable later handed to HtmlEditDisplay.
                m_eVar              = objContent.GetEditorVariablev2_0(lEVarContent, (object) m_strType);
                m_strWorkareaPath   = objAPI.ApplicationPath;
                // Needs Page; without one, this throws, and the catch below skips the remaining
                // API-based assignments.
                m_strTemplatePath   = Page.ResolveUrl(".");

                m_iSysDefaultLangID = objAPI.DefaultContentLanguage;

                // Takes ContentAPI's site path unless Path was set manually to a non-empty value.
                if (!m_bPathManuallySet || 0 == m_strSitePath.Length)
                {
                    m_strSitePath   = objAPI.SitePath;
                }
            }
            catch
            {
            }
            finally
            {
                // Fallbacks when no application path was obtained: site "/site" gives
                // "/site/workarea", and no site path gives the relative "workarea".
                if (0 == m_strWorkareaPath.Length) 
                {
                    if (0 < m_strSitePath.Length)
                    {
                        m_strWorkareaPath   = CatPath (m_strSitePath, "workarea", false);
                    }
                    else
                    {
                        m_strWorkareaPath   = "workarea";
                    }
                }

                // For example, "/site/workarea" becomes "/site/workarea/ewebeditpro/"; the
                // trailing slash marks a folder.
                m_strEditorPath     = CatPath (m_strWorkareaPath, "ewebeditpro", true);

                // The base control takes the editor folder on every EarlyRender, so it follows any
                // change in the workarea path.
                base.Path = m_strEditorPath;
            }
        }
        
        /// <summary>
        /// Cat a directory and filename, or just a directory.
        /// </summary>
        /// <param name="strBegin">First part</param>
        /// <param name="strEnd">Second part</param>
        /// <param name="bFinalSlash">Should the output end with a directory path</param>
        /// <returns></returns>
        private string CatPath(string strBegin, string strEnd, bool bFinalSlash)
        {
            string  strRetVal   = "";
            // Backslashes become forward slashes and outer spaces are trimmed, so "C:\a " becomes
            // "C:/a".
            strBegin            = strBegin.Replace ('\\', '/'); strBegin = strBegin.Trim ();
            strEnd              = strEnd.Replace ('\\', '/');   strEnd = strEnd.Trim ();
            // A slash is always inserted, and the doubled slashes are collapsed below: "/site/" +
            // "workarea" gives "/site//workarea", then "/site/workarea".
            strRetVal           = strBegin + "/" + strEnd;

            if (bFinalSlash)
            {
                strRetVal       += "/";
            }

            // Each Replace halves runs of slashes, so two passes reduce up to four slashes in a
            // row to one; "a////b" becomes "a//b", then "a/b".
            strRetVal           = strRetVal.Replace ("//", "/");
            strRetVal           = strRetVal.Replace ("//", "/");

            return strRetVal;
        }
        
        /// <summary>
        /// Returns the Set value, unless a license exists, in which case the license is returned.
        /// </summary>
        /// <param name="strVal">Value</param>
        /// <returns></returns>
        private string LicenseValue(string strVal)
        {
            // A non-empty base License always takes priority over the value passed in.
            if (License.Length > 0)
            {
                return (License);
            }
            else
            {
                return strVal;
            }
        }

        /// <summary>
        /// Gets the title, the XML, and the main content of a content item with the given ID.
        /// </summary>
        /// <returns>success</returns> 
        private bool SetContentInformation(long idContent, int idLanguage)
        {
            bool bSuccess               = false;
            // Derived fields are reset first so that a failed or skipped load does not leave the
            // previous item's folder, type, archive or template flags behind.
            m_iContentSaveAsId          = idContent;
            m_iFolderID = 0;
            m_strContentPath            = String.Empty;
            m_bArchived = false;
            m_strContentType            = String.Empty;
            m_bFolderHasXMLTemplate     = false;
            m_bIsFormDesign = false;

            try
            {
                if(IsLoggedIn)
                {
                    if (idContent != 0)
                    {
                        if (base.DesignMode) 
                        {
                            // The designer fetches the HTML through the SOAP connection and fills
                            // none of the folder, type or path fields.
                            m_strHtml   = SiteConnection.ShowContentBlockEx (idContent, "", 0, Language);
                            bSuccess    = true;
                        }
                        else
                        {
                            ContentAPI objAPI = new ContentAPI();
                            // The language is set on the API before the fetch so that the edit
                            // copy comes back in the requested language.
                            objAPI.ContentLanguage = idLanguage;
                            ContentEditData objContentData = objAPI.EkContentRef.GetContentForEditing(idContent);
                            int iContentType                = -1;
                            // A null result leaves bSuccess false and the fields as reset above,
                            // so the caller does not mark the content as drawn.
                            if (null != objContentData)
                            {
                                m_iContentSaveAsId          = idContent;
                                m_iFolderID = objContentData.FolderId;
                                m_strContentTitle           = objContentData.Title;
                                if (null != objContentData.XmlConfiguration)
                                {
                                    // Only a template with a non-zero ID counts, and only when
                                    // XmlConfiguration is present.
                                    m_bFolderHasXMLTemplate     = (0 != objContentData.XmlConfiguration.Id);
                                }
                                // Only the live Forms type selects form design; an archived form
                                // is not edited as a form here.
                                m_bIsFormDesign = ( ((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms) == objContentData.Type);
                                iContentType                = objContentData.Type;
                                // Archived and live content both map to "HTML", and archived and
                                // live forms both map to "Form"; the archived variants also set
                                // m_bArchived, and any other type gives an empty type.
                                switch (iContentType)
                                {
                                    case ((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.Archive_Content) :
                                        m_bArchived             = true;
                                        m_strContentType        = "HTML";
                                        break;
                                    case ((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.Content) :
                                        m_strContentType        = "HTML";
                                        break;
                                    case ((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.Archive_Forms) :
                                        m_bArchived             = true;
                                        m_strContentType        = "Form";
                                        break;
                                    case ((int)Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms) :
                                        m_strContentType        = "Form";
                                        break;
                                    default:
                                        m_strContentType        = "";
                                        break;
                                }

                                // Manual text keeps precedence: the metadata above is still
                                // loaded, but the HTML is not replaced.
                                if (!UseManualySetHtmlText())
                                {
                                    if (m_bFolderHasXMLTemplate)
                                    {
                                        // Items in a folder with an XML template get a "not
                                        // supported" heading instead of their HTML, and
                                        // UndoCheckOutv2_0 is called for the item.
                                        m_strHtml   = "<h3>" + RetrieveMessage(m_enumMessages.emsgErrDesignNotSupp) + "</h3>";
                                        SiteConnection.api.EkContentRef.UndoCheckOutv2_0 (idContent);
                                    }
                                    else
                                    {
                                        m_strHtml   = objContentData.Html;
                                    }
                                }
                                // The path and success flag are set whether or not manual text
                                // replaced the HTML.
                                m_strContentPath    = objContentData.Path;
                                bSuccess            = true;
                            }
                        }
                    }
                }
                else if (!UseManualySetHtmlText())
                {
                    // When not logged in, the display becomes a red not-logged-in heading unless
                    // manual text is in use.
                    m_strHtml       = "<h2 style=\"color:red\">" + RetrieveMessage(m_enumMessages.emsgNotLoggedIn) + "</h2>";
                }
            }
            catch
            {
                StringBuilder sbAlert           = new StringBuilder();
                // The message uses {0:D} with m_iMsgContentId, the last non-zero ID given to
                // ContentID, so ID 42 reads "...given ID (42) does not exist?".
                sbAlert.AppendFormat (RetrieveMessage(m_enumMessages.emsgErrGetContent), m_iMsgContentId);

                m_strHtml           = "<p style=\"font-weight:bold;font-size:18;color:darkred;\">" + sbAlert.ToString() + "</p>";

            }
            return bSuccess;
        }

        /// <summary>
        /// Action menu script.
        /// </summary>
        private string CMSMenuCreationScript()
        {
            return string.Empty;
        }

        /// <summary>Get the requested application setting using the correct web config file.</summary>
        private string GetSiteAppSetting(string name)
        {
            // Inside the designer, settings come from the project's web.config through
            // IWebApplication; otherwise they come from the running application's configuration.
            if (Page != null && Page.Site != null && Page.Site.DesignMode)
            {
                IWebApplication webApp = (IWebApplication)Page.Site.GetService(typeof(IWebApplication));
                if (webApp!=null) {
                    // Opened read-only through the design host, since the running application's
                    // configuration is not available in the designer.
                    System.Configuration.Configuration webConfig = webApp.OpenWebConfiguration(true);

                    if (webConfig != null) {
                        return (webConfig.AppSettings.Settings[name].Value);
                    } else {
                        // A missing host service or config file gives a fixed marker text instead
                        // of a setting value.
                        return ("CONFIG NULL");
                    }
                } 
                else {
                    return ("APP NULL");
                }
            } 
            else {
                // At run time, ConfigurationManager returns null for a missing key.
                return (ConfigurationManager.AppSettings.Get(name));
            }
        }

        /// <summary>
        /// Sets the control messages in the current language.
        /// </summary>
        private void InitializeMessages()
        {
            m_aryStrMessages    = new string[5];

            // Each index here must match the value of the same-named m_enumMessages member.
            m_aryStrMessages[0] = "Please log into the CMS400 before editing site content.";
            // Contains a {0:D} placeholder that SetContentInformation fills with the content ID.
            m_aryStrMessages[1] = "The requested content is not available for editing.  Either the content is checked out by another person or the content with the given ID ({0:D}) does not exist?";
            m_aryStrMessages[2] = "Data Design content is not supported.";
            m_aryStrMessages[3] = "Content Title:";
        }

        /// <summary>
        /// Retrieves the control message associated with the index.
        /// </summary>
        /// <param name="idx">Message index.</param>
        private string RetrieveMessage(m_enumMessages idx)
        {
            if (null != m_aryStrMessages)
            {
                // The enum value is the array index, so emsgContentTitle (3) returns "Content
                // Title:".
                return m_aryStrMessages[(int) idx];
            }
            else
            {
                // Returns an empty string when the messages were never initialised.
                return "";
            }
        }

        /// <summary>
        /// Should the manually set HTML text be used?
        /// </summary>
        private bool UseManualySetHtmlText()
        {
            if (DesignMode)
            {
                // In the designer, only an explicit Text assignment counts, so setting an ID still
                // loads CMS content.
                return m_bTextManuallySet;
            }
            else
            {
                // At run time, a zero content ID also counts as manual, so nothing is fetched
                // until an ID has been stored.
                return (m_bTextManuallySet || 0 == m_iContentId);
            }
        }

        /// <summary>
        /// Does a string specify a physical path.
        /// </summary>
        /// <param name="strFile">File path.</param>
        /// <returns>true if a specific path is specified in the filename.</returns>
        private bool IsPathSpecified(string strFile)
        {
            // True for a leading "/" or "\", or for "://" or ":\\" anywhere; "!/x.css" and
            // "+/x.css" do not match, so their prefixes are expanded.
            return (0 == strFile.IndexOf('/') 
                    || 0 == strFile.IndexOf('\\') 
                    || -1 != strFile.IndexOf("://")
                    || -1 != strFile.IndexOf(":\\\\")
                   );
        }

        /// <summary>
        /// Provides language name.
        /// </summary>
        /// <param name="iLang">Language ID</param>
        /// <returns>Language description</returns>
        private string LangugeDescription (int iLang)
        {
            // The language is shown as its numeric ID, for example "1033".
            return iLang.ToString();
        }

        /// <summary>
        /// Make a full path for a file reference.
        /// </summary>
        /// <param name="strUseRelPathFile">Filename.</param>
        /// <returns>Full filename</returns>
        private string MakeFullPathFromPage(string strUseRelPathFile)
        {
            string strFile      = strUseRelPathFile.Trim();
            // Paths that are already specified are returned trimmed but otherwise unchanged.
            if (!IsPathSpecified(strFile))
            {
                string strBase  = "";
                if (0 == strFile.IndexOf(m_strcCmsWorkareaPathSymbol))
                {
                    strBase     = FindWorkareaLoc ();
                    strFile     = strFile.Remove (0, m_strcCmsWorkareaPathSymbol.Length);
                }
                else if (0 == strFile.IndexOf(m_strcCmsCssPathSymbol))
                {
                    strBase     = CatPath (FindWorkareaLoc(), "csslib", true);
                    strFile     = strFile.Remove (0, m_strcCmsCssPathSymbol.Length);
                }
                else if (0 == m_strTemplatePath.Length)
                {
                    // Plain relative names use the page's folder from EarlyRender, or the site
                    // path when that folder is empty.
                    strBase     = m_strSitePath;
                }
                else
                {
                    strBase     = m_strTemplatePath;
                }

                // For example, "styles/a.css" with template path "/app/pages" becomes
                // "/app/pages/styles/a.css".
                strFile         = CatPath (strBase, strFile, false);
            }

            return strFile;
        }

        /// <summary>Associate a cms hosting to the workarea</summary>
        private HtmlEditDisplay CreateEditDisplay()
        {
            // Built only on the first call. Later changes to content ID, folder, path, language or
            // flags do not reach the display, so callers must finish loading before the first
            // render.
            if (null == m_objHtmlClientDisplay)
            {
                m_objHtmlClientDisplay = new HtmlEditDisplay(ID.ToString().Trim(), m_strEditorPath, m_eVar, BaseURL, 
                    FindWorkareaLoc(), m_strContentPath, m_strEditorReady, m_iFolderID, m_iContentId, m_bEnableUpload, 
                    m_strToolbarReset, m_bShowCMSToolbar, this.IsLoggedIn, m_bIncludeContentInfo, m_bSafeEncode, 
                    m_iLanguageID, m_strContentType);
            }
            return (m_objHtmlClientDisplay);
        }

        private bool IsInPostBack()
        {
            // Without a Page, the control is never treated as being in a postback.
            return ((null != Page) && Page.IsPostBack);
        }

        private bool AllowEditorRender()
        {
            // On first load, rendering always proceeds; on a postback, only when
            // m_bRenderOnPostback is set.
            return (!IsInPostBack() || m_bRenderOnPostback);
        }

        private string ReadPostFieldValue(string strField, string strDefault)
        {
            string strFieldVal  = strDefault;
            // The posted form is read only when the default is empty and the page is posting back;
            // a non-empty default always wins.
            if (0 == strFieldVal.Length && IsInPostBack())
            {
                string strFldID = "";
                // The form field name is built from this control's ID and the field name, so it
                // must match the names that HtmlEditDisplay writes.
                strFldID        = HtmlEditDisplay.MakeFieldNameFromId (ID.ToString(), strField);
                // A field missing from the post leaves the empty default.
                if (null != Page.Request.Form[strFldID])
                {
                    strFieldVal = Page.Request.Form[strFldID].ToString();
                }
            }

            return strFieldVal;
        }

        private string RetrievePostedContent()
        {
            string strLocalText     = "";
            strLocalText            = base.Text;
            if (IsInPostBack() && RetrieveSafeEncoding())
            {
                // The posted text is HTML-decoded only on a postback with encoding on, so
                // "&lt;p&gt;" becomes "<p>".
                strLocalText        = this.Context.Server.HtmlDecode (strLocalText);
            }

            return strLocalText;
        }

        private bool RetrieveSafeEncoding()
        {
            // Compares lower-cased text, so "True" from bool.ToString() counts as true.
            return ("true" == ReadPostFieldValue ("SafeEncode", m_bSafeEncode.ToString()).ToLower());
        }

        private string RetrieveContentTitle()
        {
            // The result is stored back into the field, so later calls return it without reading
            // the form again.
            m_strContentTitle   = ReadPostFieldValue ("ContentTitle", m_strContentTitle);
            return m_strContentTitle;
        }

        private long RetrieveContentID()
        {
            long lContentId     = 0;
            // The default is empty, so on a postback the posted ContentID is read; outside a
            // postback, or when it is missing, the result is 0.
            string strVal       = ReadPostFieldValue ("ContentID", "");
            if (0 != strVal.Length)
            {
                // Convert.ToInt64 throws a FormatException for non-numeric text.
                lContentId      = Convert.ToInt64 (strVal);
            }

            return lContentId;
        }

        private long RetrieveLanguageID()
        {
            long lLanguageId    = 0;
            // The current language is passed as the default, which is never empty, so this returns
            // m_iLanguageID.
            string strVal       = ReadPostFieldValue("Language", m_iLanguageID.ToString());
            if (0 != strVal.Length)
            {
                lLanguageId     = Convert.ToInt64(strVal);
            }

            return lLanguageId;
        }

        private string RetrieveContentAction()
        {
            // Like the title, a value found in the post is kept in the field for later calls.
            m_strContentAction  = ReadPostFieldValue ("Action", m_strContentAction);
            return m_strContentAction;
        }

        private string RetrieveContentType()
        {
            // Like the title, a value found in the post is kept in the field for later calls.
            m_strContentType    = ReadPostFieldValue ("ContentType", m_strContentType);
            return m_strContentType;
        }

        /// <summary>
        /// Designer attached through the Designer attribute; it leaves design-time HTML to
        /// ControlDesigner, which uses the control's own render path and so shows
        /// DesignTimeDisplay.
        /// </summary>
        internal class HtmlEditDesigner : ControlDesigner
        {
            public override String GetDesignTimeHtml()
            {
                return base.GetDesignTimeHtml();
            }
        }
    }
}
