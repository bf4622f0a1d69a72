/*
 * Renders, for users allowed to act, a single image link that opens the dragdropctl.aspx upload
 * page in a ThickBox frame. The page then either adds a new asset to a folder or replaces an
 * existing asset. The target ID comes from personalizable defaults, or from the current request
 * when DynamicParameter names query-string keys; GetAssetID and GetFolderID fall back to the
 * defaults when nothing usable is found. UserCanOperate checks permissions through the content API
 * before BuildControl builds the URL from mode, language, taxonomy and upload restrictions.
 * Property setters mark the control dirty, and RenderContents forces a rebuild when Text is empty,
 * so Fill runs BuildOutput and BuildControl again. At design time a placeholder naming the mode
 * and active ID is shown instead.
 */
#region Using
using System;
using System.ComponentModel;
using System.Text;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI;
using System.Drawing.Design;
using System.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Validation;

using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.API;

#endregion

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// AssetControl is a broadcast server web part control. It displays a specified asset. It is also possible to edit it to add a new, replace one on the server or simply remove it.
    /// </summary>
    public class AssetControl : EkWebPart
    {
        #region Variable Declaration
        /// <summary>
        /// Folder used in Add mode when no dynamic folder ID applies; 0 stands for the root folder.
        /// </summary>
        private long _DefaultFolderID = 0;
        private long _DefaultAssetID = 0;
        /// <summary>
        /// Comma-separated list of query-string keys read by GetActiveParameter; blank means the
        /// defaults are always used.
        /// </summary>
        private string _DynamicParameter = string.Empty;
        private long _TaxonomyID = 0;
        /// <summary>
        /// Cache filled on the first read of folder_data and kept for the life of this control
        /// instance.
        /// </summary>
        FolderData _folder_data = null;

        /// <summary>
        /// Add targets a folder and any other value targets an existing asset; BuildControl may
        /// switch Update to Add while rendering.
        /// </summary>
        private UploadTypeEnum _UploadType = UploadTypeEnum.Add;
        /// <summary>
        /// Passed through unchanged as the isimage URL argument; 1 restricts uploads to images and
        /// 0 allows all asset types.
        /// </summary>
        private int _IsImage = 0;
        private string _OverrideExtension = "";

        #endregion

        # region Properties

        /// <summary>
        /// Loads the folder for whatever FolderID resolves to at first access; later changes to
        /// DynamicParameter or DefaultFolderID do not refresh the cached value.
        /// </summary>
        private FolderData folder_data
        {
            get
            {
                if (null == _folder_data)
                {
                    _folder_data = this.Connection.contentapi.GetFolderById(this.FolderID);
                }
                return _folder_data;
            }
        }

        /// <summary>
        /// Gets or sets the "Default FolderID" property.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("0"), Browsable(true)]
        [Description("The ID of the folder where assets are added. This property is used when the UploadType property is set to Add. Root is 0.")]
        [Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor))]
        [Personalizable(), WebBrowsable(true)]
        public long DefaultFolderID
        {
            get
            {
                return _DefaultFolderID;
            }
            set
            {
                // Only a changed value that passes IsValid is stored, and SetDirty runs first so
                // the next Fill rebuilds the output; TaxonomyID, IsImage and DefaultAssetID follow
                // the same pattern.
                if (value != _DefaultFolderID && IsValid(value))
                {
                    SetDirty();
                    _DefaultFolderID = value;
                }
            }
        }

        [Category("Jallavik"), DefaultValue("0")]
        [Description("The ID of the taxonomy where assets are added.")]
        [Personalizable(), WebBrowsable(true)]
        public long TaxonomyID
        {
            get
            {
                return _TaxonomyID;
            }
            set
            {
                if (value != _TaxonomyID && IsValid(value))
                {
                    SetDirty();
                    _TaxonomyID = value;
                }
            }
        }

        [Category("Jallavik"), DefaultValue("0")]
        [Description("Setting this control to 1 (one) restricts the control so only images can be uploaded. 1 - restrict the control to uploading images only. 0 - upload all types of assets.")]
        public int IsImage
        {
            get
            {
                return _IsImage;
            }
            set
            {
                if (value != _IsImage && IsValid(value))
                {
                    SetDirty();
                    _IsImage = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the "Override Extension" property.
        /// </summary>
        [Category("Jallavik"), DefaultValue("0")]
        [Description("Allows you to restrict the type of asset that can be uploaded by its extension. For example, to restrict the control to uploading Word documents, enter doc in the property. Important: When using this property, enter only the extension’s letters not the wildcard (*) or the dot (.).")]
        public string OverrideExtension
        {
            get { return _OverrideExtension; }
            set
            {
                // No IsValid check here, unlike the numeric properties; any changed string is
                // stored and marks the control dirty.
                if (value != _OverrideExtension)
                {
                    SetDirty();
                    _OverrideExtension = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the "UploadType" property.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0)]
        [Description("Selects whether the control will add a document to a folder or overwrite an existing document.")]
        [Personalizable(), WebBrowsable(true)]
        public UploadTypeEnum UploadType
        {
            get
            {
                return _UploadType;
            }
            set
            {
                // Only a changed mode is stored and marks the control dirty.
                if (_UploadType != value)
                {
                    SetDirty();
                    _UploadType = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the "Default DocumentID" property.
        /// </summary>
        [Bindable(true), Category("Jallavik")]
        [Description("The ID of the asset you want to update. This property is used when the UploadType property is set to Update.")]
        [DefaultValue(0)]
        [Editor(typeof(ContentBlockUITypeEditor), typeof(UITypeEditor))]
        [Personalizable(), WebBrowsable(true)]
        public long DefaultAssetID
        {
            get
            {
                return _DefaultAssetID;
            }
            set
            {
                if (value != _DefaultAssetID && IsValid(value))
                {
                    SetDirty();
                    _DefaultAssetID = value;
                }
            }
        }

        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Content ID or Folder ID dynamically.
        /// Content ID will be read if mode is Update.  
        /// Folder ID will be read if mode is Add. 
        /// Set to String.Empty if you wish to always display the default DocumentID or FolderID (static.)
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("None - Use Default"), TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Description("Gets or Sets the QueryString parameter to read a Content ID or Folder ID dynamically. Content ID will be read if mode is Update. Folder ID will be read if mode is Add. Set to String.Empty if you wish to always display the default DocumentID or FolderID (static.)")]
        [Personalizable(), WebBrowsable(true)]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // Checks the value for special characters before storing it; unlike the other
                // setters, this one does not call SetDirty.
                CheckForSpecialChars("Dynamic Parameter", value);
                _DynamicParameter = value;
            }
        }

        /// <summary>
        /// Returns the active ID (AssetID or FolderID depending on mode and dynamic parameters.)
        /// </summary>
        protected long ActiveID
        {
            get
            {
                // Add mode works on a folder and every other mode on an asset; e.g. Update with
                // DefaultAssetID 12 and no query match yields 12.
                if (UploadType == UploadTypeEnum.Add)
                {
                    return this.FolderID;
                }
                else
                {
                    return this.AssetID;
                }
            }
        }

        /// <summary>
        /// Gets the AssetID.
        /// </summary>
        protected long AssetID
        {
            get
            {
                return GetAssetID();
            }
        }

        /// <summary>
        /// Gets the FolderID
        /// </summary>
        protected long FolderID
        {
            get
            {
                return GetFolderID();
            }
        }

        #endregion
        # region Helpers
        protected bool Static
        {
            get
            {
                // A new converter is built on each read, and its standard values decide what
                // counts as the static choice.
                DynamicContentIDTypeConverter dynamicTypeConverter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection staticDynamic = new TypeConverter.StandardValuesCollection(dynamicTypeConverter.GetStandardValues());
                // The parameter is static when, after trimming, it is empty or equals the
                // converter's second standard value, in which case the query string is ignored.
                if (((string)(staticDynamic[1].ToString())) == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }
        long GetTaxonomyID()
        {
            long retVal = TaxonomyID;

            // A positive TaxonomyId query value overrides the TaxonomyID property, and zero or
            // negative keeps the property; a non-numeric value makes Convert.ToInt64 throw to the
            // caller.
            if ((System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"] != null) && (Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"]) > 0))
            {
                retVal = Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"]);
            }
            return retVal;
        }
        /// <summary>
        /// Design time and static mode use DefaultAssetID directly; otherwise the query value wins,
        /// and the -1 sentinel from GetActiveParameter falls back to the default.
        /// </summary>
        long GetAssetID()
        {
            if (this.DesignTime)
            {
                return DefaultAssetID;
            }
            if (Static)
            {
                return DefaultAssetID;
            }
            else
            {
                long id = GetActiveParameter();
                if (id == -1)
                {
                    return DefaultAssetID;
                }
                else
                {
                    return id;
                }
            }
        }
        /// <summary>
        /// Same fallback as GetAssetID, but a query-supplied folder must also exist; e.g. a query
        /// ID for which GetFolderById returns null or throws yields DefaultFolderID.
        /// </summary>
        long GetFolderID()
        {

            if (this.DesignTime)
            {
                return DefaultFolderID;
            }
            if (Static)
            {
                return DefaultFolderID;
            }
            long id = GetActiveParameter();
            if (id != -1)
            {
                Jallavik.Cms.FolderData fd = null;
                // Any exception from the lookup is ignored and treated like a missing folder.
                try
                {
                    fd = this.Connection.contentapi.GetFolderById(id);
                }
                catch
                {   }
                if (fd == null)
                {
                    id = -1;
                }
            }
            if (id == -1)
            {
                return DefaultFolderID;
            }
            else
            {
                return id;
            }
        }
        /// <summary>
        /// Returns the first query-string value, converted to long, among the keys in
        /// DynamicParameter, or -1 when no key is present or conversion fails.
        /// </summary>
        long GetActiveParameter()
        {
            try
            {
                // With a list such as "id,folder", keys are tried in order, as split and
                // untrimmed, and the first present one decides; e.g. ?folder=7 returns 7. A
                // present key with a non-numeric value ends the search with -1 instead of trying
                // the next key.
                if (DynamicParameter.IndexOf(",") != -1) // more than 1
                {
                    string[] vals = DynamicParameter.Split(',');
                    if ((vals != null) && (vals.Length > 0))
                    {
                        foreach (string val in vals)
                        {
                            if (this.Page.Request.QueryString[val] != null)
                            {
                                return Convert.ToInt64(this.Page.Request.QueryString[val]);
                            }
                        }
                    }
                }
                else if (this.Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                return -1;
            }
            catch
            {
                return -1;
            }
        }

        /// <summary>
        /// Returns false outside run time; otherwise the check depends on UploadType at the moment
        /// of the call.
        /// </summary>
        bool UserCanOperate()
        {
            if (RunTime)
            {
                if (UploadType == UploadTypeEnum.Add)
                {
                    // Add needs folder add permission for the caller, a folder without
                    // XmlConfiguration, and a folder that is not a blog or discussion type;
                    // folder_data is loaded here on first use.
                    return Connection.contentapi.EkContentRef.IsAllowed(this.GetFolderID(), this.Language, "Folder", "add", Connection.contentapi.RequestInformationRef.CallerId) &&  folder_data.XmlConfiguration == null && !IsBlogOrForum();
                }
                else
                {
                    // Update needs edit permission on the asset resolved by GetAssetID.
                    return this.Connection.contentapi.EkContentRef.IsAllowed(this.GetAssetID(), this.Language, "Content", "edit", this.Connection.contentapi.RequestInformationRef.CallerId);
                }
            }
            else
            {
                return false;
            }
        }

        // Assets can't be added to blog or forum folders.
        bool IsBlogOrForum()
        {
            return folder_data.FolderType == (int)EkEnumeration.FolderType.Blog ||
                folder_data.FolderType == (int)EkEnumeration.FolderType.DiscussionBoard ||
                folder_data.FolderType == (int)EkEnumeration.FolderType.DiscussionForum;
        }

        #endregion

        #region "Events"
        /// <summary>
        /// Adds output to prime the viewstate of the control
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
        {
            // Output is wrapped in a div, and the jQuery and ThickBox script and CSS are
            // registered because the rendered link uses the ek_thickbox class.
            this.WrapTag = "div";
            this.DoInitFill = false;
            this.RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
        }
        #endregion
        #region Design, Build, and Rendering

        /// <summary>
        /// Returns the link HTML; an empty string when the user may not act, the feature is not
        /// enabled or anything throws; or the design-time text outside run time.
        /// </summary>
        string BuildControl()
        {
            if (RunTime)
            {
                #region if runtime
                // The link is built only when UserCanOperate passes and the
                // DocumentManagementSystem feature is enabled.
                if (UserCanOperate() && this.Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocumentManagementSystem, false))
                {
                    try
                    {
                        ContentData cd = null;
                        bool AddForLang = false;
                        string strCurExt = string.Empty;
                        if (RunTime)
                        {
                            // The asset is loaded in both modes: in Update it must exist, and in
                            // Add an existing asset in another language switches the URL to the
                            // add-for-language form.
                            cd = this.Connection.contentapi.GetContentById(this.AssetID);
                            if (UploadTypeEnum.Update == UploadType)
                            {
                                if (null == cd || cd.Id == 0)
                                {
                                    // The assignment goes through the setter, which marks the
                                    // control dirty, and the mode stays Add for later calls on
                                    // this instance.
                                    UploadType = UploadTypeEnum.Add;
                                }
                            }
                            if (null != cd && cd.Id != 0)
                            {
                                // AddForLang is set only when a real asset was loaded and its
                                // language differs from the control's LanguageID.
                                AddForLang = (cd.LanguageId != this.LanguageID);
                                strCurExt = cd.AssetData.FileExtension;
                            }
                            // Permission is checked again because the mode may have just changed
                            // from Update to Add, which needs folder permission instead of edit
                            // permission.
                            if (!UserCanOperate())
                            {
                                return "";
                            }
                        }
                        string taxid = "";
                        // E.g. a TaxonomyId of 5 appends &TaxonomyId=5 to the upload URL; 0
                        // appends nothing.
                        if (GetTaxonomyID() != 0)
                        {
                            taxid = "&TaxonomyId=" + GetTaxonomyID();
                        }

                        System.Text.StringBuilder sb = new System.Text.StringBuilder();
                        string strDocWindow = string.Empty;

                        if (UploadTypeEnum.Add == this.UploadType)
                        {
                            // The add-for-language form passes the asset ID as both mode_id and
                            // content_id along with DefaultFolderID, while plain Add passes the
                            // resolved FolderID as mode_id.
                            if (AddForLang)
                            {
                                strDocWindow = "dragdropctl.aspx?mode=0&mode_id=" + AssetID + "&content_id=" + AssetID + "&addforlang=1&folder_id=" + DefaultFolderID + "&lang_id=" + Connection.api.RequestInformationRef.ContentLanguage + taxid + "&isimage=" + IsImage + "&overrideextension=" + OverrideExtension; ;
                            }
                            else
                            {
                                strDocWindow = "dragdropctl.aspx?mode=0&mode_id=" + FolderID + "&lang_id=" + Connection.api.RequestInformationRef.ContentLanguage + taxid + "&isimage=" + IsImage + "&overrideextension=" + OverrideExtension;
                            }
                        }
                        else
                        {
                            // Update stores the asset's folder in DefaultFolderID through the
                            // setter, which marks the control dirty, and passes the asset's
                            // current extension instead of OverrideExtension; a failure here is
                            // caught below and yields empty output.
                            DefaultFolderID = Connection.contentapi.ShowContentById(AssetID, false, true).FolderId;
                            strDocWindow = "dragdropctl.aspx?mode=1&mode_id=" + AssetID + "&folder_id=" + DefaultFolderID + "&lang_id=" + Connection.api.RequestInformationRef.ContentLanguage + taxid + "&isimage=" + IsImage + "&overrideextension=" + strCurExt;
                        }

                        // Frame size and options travel as query arguments after the page URL, and
                        // the image carries the control's ClientID as its id.
                        sb.Append("<a href=\"" + this.Connection.api.ApplicationPath + strDocWindow + "&EkTB_iframe=true&height=100&width=500&refreshCaller=true&scrolling=false\" class=\"ek_thickbox\" title=\"" + Connection.api.EkMsgRef.GetMessage("Document Management System") + "\" width=\"585\" height=\"98\" frameborder=\"0\" scrolling=\"no\"><img id=\"" + this.ClientID + "\" title=\"" + Connection.api.EkMsgRef.GetMessage("alt add assets text") + "\" border=\"0\" src=\"" + Connection.api.ApplicationPath + "images/application/import1.gif\"/></a>");
                        return sb.ToString();
                    }
                    catch
                    {
                        return "";
                    }
                }
                else
                {
                    return "";
                }
                #endregion
            }
            else
            {
                return GetDesignTimeString();
            }

        }
        string GetDesignTimeString()
        {
            string license_status = "";
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocumentManagementSystem, false))
            {
                license_status = LocalizeString("feature locked error") + " - Document Management";
            }
            // The placeholder names the mode and ActiveID, e.g. AssetControl[Mode=Add, ID=0],
            // followed by a lock message when the DocumentManagementSystem feature is not enabled.
            return DesignTimeParse("AssetControl[Mode=" + UploadType.ToString() + ", ID=" + this.ActiveID.ToString() + "]\n" + license_status);
        }
        /// <summary>
        /// Assembles the output. 
        /// </summary>
        protected override void BuildOutput()
        {
            // Only stores the HTML in Text; Fill decides when this runs.
            this.Text = BuildControl();
        }
        /// <summary>
        /// Populates the control with output
        /// </summary>
        public override void Fill()
        {
            // Check base first - we may not have to do anything

            if (Dirty && CallBackCheck())
            {
                // Rebuilds only when dirty and CallBackCheck allows it, then clears the dirty flag
                // so later renders reuse Text.
                _FillCount++;
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// RenderContents writes the output to the end of the control tag
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Empty Text, which is also what BuildControl returns when the user may not act,
                // forces a rebuild on every render.
                if (this.Text.Trim() == string.Empty)
                {
                    this.Dirty = true;
                }
                this.Fill();
                if (!Hide)
                {
                    writer.Write(this.Wrap(this.Text));
                }
                else
                {
                    // When hidden, the design-time placeholder is written instead of the link.
                    writer.Write(this.GetDesignTimeString());
                }
                base.RenderContents(writer);
            }
            catch (Exception exc)
            {
                // Errors are shown as ErrorNotice only at design time; at run time nothing is
                // written and the exception text is kept in _Error.
                if (this.DesignTime)
                {
                    writer.Write(ErrorNotice);
                }
                _Error = exc.ToString();
            }
        }
        public override string ToString()
        {
            // Returns freshly built HTML on each call without storing it in Text.
            return BuildControl();
        }
        #endregion
    }
}
