/*
 * Shows one CMS image asset, chosen by ID, and lets permitted users add or replace it in place.
 * RenderContents drives the work: Fill runs BuildOutput once while the control is dirty, which
 * loads the content item, sets Text and decides whether the image exists. Wrap then places that
 * HTML inside an editing toolbar, and an AssetControl upload form follows when the posted edit
 * flag is "1". The client script registered in OnInit writes 1 or 0 into a hidden field and
 * submits the form, so edit mode carries over between postbacks. UserCanOperate and the uploader
 * both read _imageExists, so they give correct answers only after BuildOutput has run.
 */
using System;
using System.Text;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Web.SessionState;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls.WebParts;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Workarea;
using Jallavik.Cms.Controls;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Web part whose output is built lazily through the Fill, BuildOutput, Wrap and RenderContents
    /// chain.
    /// </summary>
    public class ImageControl : EkWebPart
    {
        #region Members

        private long _DefaultImageID;
        /// <summary>
        /// Content item loaded by BuildOutput. It stays null at design time, without the licence,
        /// or until Fill has run; Wrap and WrapImageTag read its Title.
        /// </summary>
        private ContentBase _EkItem;
        private long _FolderID;
        private long _TaxonomyID;
        /// <summary>
        /// Set to true only when the loaded item has an asset version and its language matches the
        /// current content language. Nothing in this class sets it back to false.
        /// </summary>
        private bool _imageExists;
        /// <summary>
        /// Created lazily by InitializeAssetControl and then adjusted on each render.
        /// </summary>
        AssetControl UploadControl;
        private string _DynamicParameter = "";
        private string _Title = "";

        /// <summary>
        /// Builds the uploader at most once per instance. In add mode it starts from the resolved
        /// image and folder, but RenderContents overwrites DefaultAssetID and may change the mode
        /// afterwards.
        /// </summary>
        private void InitializeAssetControl()
        {
            if (UploadControl == null)
            {
                UploadControl = new AssetControl();
                UploadControl.Page = Page;
                UploadControl.ID = ClientID + "_Upload";
                // A positive TaxonomyId in the query string takes precedence over the TaxonomyID
                // property.
                UploadControl.TaxonomyID = GetTaxonomyID();

                if (_imageExists)
                {
                    UploadControl.UploadType = UploadTypeEnum.Update;
                }
                else
                {
                    UploadControl.UploadType = UploadTypeEnum.Add;
                    UploadControl.DefaultAssetID = ImageID;
                    UploadControl.DefaultFolderID = FolderID;
                }
            }
        }

        /// <summary>
        /// Editing needs run time and the document licence. An existing image needs edit permission
        /// on the content. Without one, add permission is checked against FolderID.
        /// </summary>
        private bool UserCanOperate()
        {
            // Edit and add rights are checked on different objects: the content item when the
            // image exists, otherwise the folder into which a new asset would be added. An item
            // whose language does not match therefore falls through to the folder add check.
            if (RunTime)
            {
                if (this.Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocManager, false))
                {
                    if (_imageExists)
                    {
                        return this.Connection.contentapi.EkContentRef.IsAllowed(this.ImageID, this.Language, "Content", "edit", this.Connection.contentapi.RequestInformationRef.CallerId);
                    }
                    else
                    {
                        return this.Connection.contentapi.EkContentRef.IsAllowed(this.FolderID, this.Language, "Folder", "add", this.Connection.contentapi.RequestInformationRef.CallerId);
                    }
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        #endregion
        #region Constructor
        #endregion
        #region Properties

        protected override void OnInit(EventArgs e)
        {
            RegisterJQueryScript();
            RegisterThickBoxScript();
            RegisterThickBoxCSS();
            StringBuilder MyOverrideClientScript = new StringBuilder();

            // The shared client function writes the flag into the hidden field and posts the whole
            // form, so the server reads the new mode on the next request.
            MyOverrideClientScript.Append("function EkEditImage_common(DivId, value) { \n");
            // The hidden field added below has the ID ClientID + "_edit", and the rendered client
            // id is looked up as DivId_DivId_edit. For example, a control with ClientID Img1
            // expects the element Img1_Img1_edit.
            MyOverrideClientScript.Append(" var obj = document.getElementById(DivId + '_' + DivId + '_edit');\n");
            MyOverrideClientScript.Append(" obj.value = value;\n");
            MyOverrideClientScript.Append(" var mainForm = document.getElementById('" + this.GetFormClientID() + "');\n");
            MyOverrideClientScript.Append(" mainForm.submit();\n");
            MyOverrideClientScript.Append("}\n");
            MyOverrideClientScript.Append("function EkEditImage(DivId) {\n");
            MyOverrideClientScript.Append(" EkEditImage_common(DivId, 1);\n");
            MyOverrideClientScript.Append("}\n");

            MyOverrideClientScript.Append("function EkDoneEditImage(DivId) {\n");
            MyOverrideClientScript.Append(" EkEditImage_common(DivId, 0);\n");
            MyOverrideClientScript.Append("}\n");

            // The script is registered under one type and key, so several instances on a page
            // share a single copy of it.
            this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "__EkImageControl_EditImage", MyOverrideClientScript.ToString(), true);

            HtmlInputHidden my_HiddenField = new HtmlInputHidden();
            my_HiddenField.ID = this.ClientID + "_edit";
            // "0" means not editing. EkEditImage sends 1 and EkDoneEditImage sends 0.
            my_HiddenField.Value = "0";
            this.Controls.Add(my_HiddenField);
            base.OnInit(e);
        }

        [Bindable(true), Category("Jallavik"), Personalizable(), DefaultValue("0"), Browsable(true), WebBrowsable(), Editor(typeof(Jallavik.Cms.Controls.DefaultFolderIDUITypeEditor), typeof(UITypeEditor)), Description("The ID of the folder you wish to select data from. Root is 0.")]
        public long FolderID
        {
            get
            {
                return _FolderID;
            }
            set
            {
                _FolderID = value;
            }
        }

        [Bindable(true), Category("Jallavik"), Personalizable(), Editor(typeof(Jallavik.Cms.Controls.ContentBlockUITypeEditor), typeof(UITypeEditor)), Description("Gets or Sets the Default Image ID for this Control."), WebBrowsable(), DefaultValue(0)]
        public long DefaultImageID
        {
            get
            {
                return _DefaultImageID;
            }
            set
            {
                // The value is assigned only when it changes, and the change marks the control
                // dirty so that the next Fill reloads the content.
                if (value != _DefaultImageID)
                {
                    _DefaultImageID = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        [Bindable(true), Category("Jallavik"), Personalizable(), DefaultValue("None - Use Default"), WebBrowsable(), Description("Gets or Sets the QueryString parameter to read a Image ID dynamically. Set to \"Use Default\" if you wish to always display the default Image ID (static.)"), TypeConverter(typeof(DynamicContentIDTypeConverter))]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // The parameter name is checked before it is stored.
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }

        [Category("Jallavik"), Personalizable(), WebBrowsable(), Description("The ID of the taxonomy where assets are added."), DefaultValue("0")]
        public long TaxonomyID
        {
            get
            {
                return _TaxonomyID;
            }
            set
            {
                if (value != _TaxonomyID)
                {
                    // A value that fails IsValid is silently ignored and the old taxonomy is kept.
                    if (IsValid(value))
                    {
                        SetDirty();
                        _TaxonomyID = value;
                    }
                }
            }
        }

        [Bindable(true), Category("Jallavik"), Description("Gets or Sets the Image Alternative/Title text. By defaut it is image file name."), DefaultValue("")]
        public string Title
        {
            get
            {
                return _Title;
            }
            set
            {
                if (value != _Title)
                {
                    SetDirty();
                    _Title = value;
                }
            }
        }


        protected long ImageID
        {
            get
            {
                return GetImageID();
            }
        }

        /// <summary>
        /// Design time and static mode always use DefaultImageID. In dynamic mode the query value
        /// is used, and a 0 result falls back to the default. For example, with DynamicParameter
        /// id, ?id=42 gives 42, while ?id=abc fails conversion, returns 0 and yields
        /// DefaultImageID.
        /// </summary>
        private long GetImageID()
        {
            if (DesignTime)
            {
                return DefaultImageID;
            }

            if (Static)
            {
                return DefaultImageID;
            }
            else
            {
                long ret;
                ret = GetImageParameter();
                if (ret == 0)
                {
                    return DefaultImageID;
                }
                return ret;
            }
        }


        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter dict = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection my_list = new TypeConverter.StandardValuesCollection(dict.GetStandardValues());
                // The control counts as static when the parameter is blank or equals the
                // converter's second standard value. Leading and trailing spaces are ignored.
                if ((my_list[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == String.Empty))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }


        private long GetImageParameter()
        {
            try
            {
                // A comma-separated list names several query keys, and the first key present in
                // the request wins. For example, with "id,img" and ?img=7 the result is 7.
                if (DynamicParameter.IndexOf(",") != -1)
                {
                    String[] parsed;
                    parsed = DynamicParameter.Split(',');
                    if (parsed.Length != 0)
                    {
                        // This should only execute once and use the first matched value:
                        foreach (string parameter in parsed)
                        {
                            if (Page.Request.QueryString[parameter] != null)
                            {
                                // If a key is present but its value is not numeric, the exception
                                // is caught below and 0 is returned without trying the keys that
                                // follow.
                                return Convert.ToInt64(Page.Request.QueryString[parameter]);
                            }
                        }
                    }
                }
                else
                {
                    if (Page.Request.QueryString[DynamicParameter] != null)
                    {
                        return Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                    }
                }
                return 0;
            }
            catch
            {
                return 0;
            }
        }
        #endregion

        #region Methods
        protected override void BuildOutput()
        {
            // The content is loaded only at run time and with the document management licence;
            // every other case renders a design-time placeholder.
            if (RunTime && this.Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocManager, false))
            {
                Jallavik.Cms.UI.CommonUI.ApiSupport.ContentResult c_result = this.Connection.api.LoadContent(this.ImageID, this.Connection.api.CmsPreview);
                _EkItem = c_result.Item;

                // An item with no asset info or an empty asset version is treated like missing
                // content, and the output becomes empty.
                if (_EkItem != null && _EkItem.AssetInfo != null && _EkItem.AssetInfo.Version.Length > 0)
                {
                    // An item in another language is still displayed, but the control then offers
                    // adding rather than editing.
                    if (_EkItem.Language == this.Connection.api.ContentLanguage)
                    {
                        _imageExists = true;
                    }

                    // A non-empty Title replaces the first single-quoted title value and the first
                    // alt value. String.Replace swaps every occurrence of each matched text.
                    if (Title != "")
                    {
                        Regex exp_title = new Regex("title='([^']+)'");
                        Match matched_title = exp_title.Match(_EkItem.Html);
                        if (matched_title.Success)
                        {
                            _EkItem.Html = _EkItem.Html.Replace(matched_title.ToString(), "title='" + Title + "'");
                        }
                        Regex exp = new Regex("alt='([^']+)'");
                        Match matched = exp.Match(_EkItem.Html);
                        if (matched.Success)
                        {
                            _EkItem.Html = _EkItem.Html.Replace(matched.ToString(), "alt='" + Title + "'");
                        }
                    }

                    // The ekimgreload query key appends the item's modified ticks to the image
                    // URL, so a changed image gets a new URL and the browser fetches it again.
                    if (System.Web.HttpContext.Current.Request.QueryString["ekimgreload"] != null)
                    {
                        string src_string = "src='";
                        int urlloc = _EkItem.Html.IndexOf(src_string);
                        if (urlloc > 0)
                        {
                            // The search for the closing quote starts one character past the
                            // opening quote. For <img src='/a.png'> the insertion lands just
                            // before the quote that follows /a.png.
                            urlloc = urlloc + src_string.Length + 1;
                            urlloc = _EkItem.Html.IndexOf("'", urlloc);
                            if (urlloc > 0 && _EkItem.Html.Length > urlloc)
                            {
                                _EkItem.Html = _EkItem.Html.Insert(urlloc, "?ekimgid" + _EkItem.DateModified.Ticks.ToString());
                            }
                        }
                    }
                    this.Text = _EkItem.Html;
                }
                else
                {
                    this.Text = "";
                }
            }
            else
            {
                try
                {
                    string licenseError = "";

                    if (!this.Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocManager, false))
                    {
                        // The licence message is appended only when the feature is off; in plain
                        // design time the placeholder shows just the ID.
                        licenseError = this.Connection.GetMessage("feature locked error") + " - Document Management";
                    }

                    this.Text = DesignTimeParse("ImageControl[ID=" + this.ImageID + "]\n" + licenseError);
                }
                catch
                {
                    // If the licence or message lookup throws, the placeholder is written without
                    // the message.
                    this.Text = DesignTimeParse("ImageControl[ID=" + this.ImageID + "]");
                }
            }
        }

        /// <summary>
        /// Assigns Jallavik Toolbar
        /// </summary>
        public override string Wrap(string Html)
        {
            string outputHtml;

            // The toolbar is added only at run time and only for users who pass UserCanOperate;
            // everyone else gets the bare HTML.
            if (RunTime)
            {
                if (UserCanOperate())
                {
                    try
                    {
                        Jallavik.Cms.ToolBar.EkWebMenu MyJallavikMenu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                        MyJallavikMenu.MenuContent.Append(Html);
                        MyJallavikMenu.ObjectInformation.ObjectTitle = _EkItem.Title;
                        MyJallavikMenu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                        MyJallavikMenu.DisplayType.DisplayType = MyJallavikMenu.DisplayType.Image;
                        MyJallavikMenu.ObjectInformation.ObjectPath = this.ClientID;

                        // ObjectStatus is derived from the posted edit flag. "1" gives "1". "0",
                        // or no flag at all, gives "0" when the image exists and "2" when it does
                        // not. Any other posted value gives "0".
                        if (Page.Request.Form[this.ClientID + "_edit"] != null)
                        {
                            if (Page.Request.Form[this.ClientID + "_edit"].ToString() == "0")
                            {
                                if (_imageExists)
                                {
                                    MyJallavikMenu.ObjectInformation.ObjectStatus = "0";
                                }
                                else
                                {
                                    MyJallavikMenu.ObjectInformation.ObjectStatus = "2";
                                }
                            }
                            else if (Page.Request.Form[this.ClientID + "_edit"].ToString() == "1")
                            {
                                MyJallavikMenu.ObjectInformation.ObjectStatus = "1";
                            }
                            else
                            {
                                MyJallavikMenu.ObjectInformation.ObjectStatus = "0";
                            }
                        }
                        else
                        {
                            if (_imageExists)
                            {
                                MyJallavikMenu.ObjectInformation.ObjectStatus = "0";
                            }
                            else
                            {
                                MyJallavikMenu.ObjectInformation.ObjectStatus = "2";
                            }
                        }
                        outputHtml = MyJallavikMenu.Render().ToString();
                    }
                    catch
                    {
                        // If the toolbar cannot be built, for example because _EkItem is still
                        // null, the plain HTML is returned instead.
                        outputHtml = Html;
                    }
                }
                else
                {
                    return Html;
                }
            }
            else
            {
                return Html;
            }
            return outputHtml;
        }
        public override void Fill()
        {
            // CallBackCheck must also pass. SetClean afterwards prevents repeated loads until a
            // property change marks the control dirty again.
            if (Dirty && CallBackCheck())
            {
                _FillCount = _FillCount + 1;
                BuildOutput();
                SetClean();
            }
        }
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Blank records whether Text was empty before Fill. If it was, the generated text
                // is cleared after rendering, so it does not persist as a set Text value.
                bool Blank = false;
                if (Text.Trim() == String.Empty)
                {
                    Blank = true;
                }
                Fill();
                // A hidden control writes only the design-time placeholder and the licence notice.
                if (!Hide)
                {
                    writer.Write(Wrap(Text));
                    if (RunTime)
                    {
                        if (UserCanOperate())
                        {
                            // The uploader is set up after Fill, so it sees the final _imageExists
                            // and _EkItem values.
                            InitializeAssetControl();
                            // With no loaded item the uploader adds a new asset to FolderID.
                            // Otherwise it is marked as an image upload and keeps the existing
                            // file extension.
                            if (_EkItem == null)
                            {
                                UploadControl.UploadType = UploadTypeEnum.Add;
                                UploadControl.DefaultFolderID = FolderID;
                            }
                            else
                            {
                                UploadControl.IsImage = 1;
                                if (_EkItem.AssetInfo != null && _EkItem.AssetInfo.FileExtension != null)
                                {
                                    UploadControl.OverrideExtension = _EkItem.AssetInfo.FileExtension;
                                }
                            }
                            // This always points the uploader at the resolved image, replacing any
                            // default set in InitializeAssetControl.
                            UploadControl.DefaultAssetID = ImageID;

                            // The same hidden field is checked under three possible posted names:
                            // joined to the client id with "_", with "$", and with the unique id
                            // and "$". Any one of them equal to "1" shows the uploader.
                            if ((Page.Request.Form[this.ClientID + "_" + this.ClientID + "_edit"] != null && Page.Request.Form[this.ClientID + "_" + this.ClientID + "_edit"].ToString() == "1")
                            || (Page.Request.Form[this.ClientID + "$" + this.ClientID + "_edit"] != null && Page.Request.Form[this.ClientID + "$" + this.ClientID + "_edit"].ToString() == "1")
                            || (Page.Request.Form[this.UniqueID + "$" + this.ClientID + "_edit"] != null && Page.Request.Form[this.UniqueID + "$" + this.ClientID + "_edit"].ToString() == "1"))
                            {
                                writer.Write("<br />");
                                UploadControl.RenderControl(writer);
                            }
                        }
                    }
                }
                else
                {
                    string licenseError = "";

                    if (!this.Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.DocManager, false))
                    {
                        licenseError = LocalizeString("feature locked error") + " - Document Management";
                    }

                    writer.Write(DesignTimeParse("ImageControl[ID=" + this.ImageID + "]\n" + licenseError));
                }
                if (Blank)
                {
                    ClearText();
                }

                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Errors are shown only at design time. At run time the exception is swallowed,
                // and only what was written before the failure reaches the page.
                if (DesignTime)
                {
                    writer.Write(this.ErrorNotice);
                    writer.Write(ex.ToString());
                }
            }
        }

        private long GetTaxonomyID()
        {
            long _SelectedTaxonomyID = TaxonomyID;

            // Convert.ToInt64 throws on a non-numeric value, and this method has no catch. A value
            // of 0 or below leaves the property value in use.
            if (System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"] != null && Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"]) > 0)
            {
                _SelectedTaxonomyID = Convert.ToInt64(System.Web.HttpContext.Current.Request.QueryString["TaxonomyId"]);
            }

            return _SelectedTaxonomyID;
        }

        string WrapImageTag(string url)
        {
            // Input that already contains an img tag is returned as is. Otherwise a double-quoted
            // tag is built, and an empty Title is filled from the item title through _Title, which
            // bypasses the setter's dirty marking.
            if (url.IndexOf("<img src") == -1)
            {
                if (Title.Length == 0)
                {
                    _Title = _EkItem.Title;
                }
                return "<img src=\"" + url + "\" alt=\"" + Title + "\" title=\"" + Title + "\" />";
            }
            else
                return url;
        }
        #endregion
    }
}
