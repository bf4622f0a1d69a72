namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Drawing.Design;
    using System.IO;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Text;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework.UI;

    /// <summary>
    /// FolderBreadcrumb
    /// </summary>
    [DefaultProperty("Text")]
    [ToolboxData ("<{0}:FolderBreadcrumb runat=\"server\"></{0}:FolderBreadcrumb>")]
    public class FolderBreadcrumb : EkXsltBase
    {
        #region Enums

        /// <summary>
        /// Enum DisplayStyles
        /// </summary>
        /// <value>Vertical, Horizontal</value>
        /// <remarks></remarks>
        public enum DisplayStyles
        {
            Vertical,
            Horizontal
        }

        /// <summary>
        /// Modes
        /// </summary>
        /// <value>Normal, DisplayOnly</value>
        /// <remarks></remarks>
        public enum Modes
        {
            Normal,
            DisplayOnly
        }

        #endregion Enums

        // WCAG -- DO NOT ADD MORE CSS METHODS/PROPERTIES! This is just to cover the Web Accessibility properties
        #region Properties - CSS for Accessibility

        /// <summary>
        /// override FontInfoName
        /// </summary>
        /// <value></value>
        /// <returns>base Font</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }

        /// <summary>
        /// override ForeColor
        /// </summary>
        /// <value>ForeColor</value>
        /// <returns>base ForeColor</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                base.ForeColor = value;
            }
        }

        /// <summary>
        /// override BackColor
        /// </summary>
        /// <value>BackColor</value>
        /// <returns>base BackColor</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
            }
        }

        /// <summary>
        /// override BorderColor
        /// </summary>
        /// <value>BorderColor</value>
        /// <returns>BorderColor</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Color BorderColor
        {
            get
            {
                return base.BorderColor;
            }
            set
            {
                base.BorderColor = value;
            }
        }

        /// <summary>
        /// override BorderStyle
        /// </summary>
        /// <value>BorderStyle</value>
        /// <returns>BorderStyle</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override BorderStyle BorderStyle
        {
            get
            {
                return base.BorderStyle;
            }
            set
            {
                base.BorderStyle = value;
            }
        }

        /// <summary>
        /// override BorderWidth
        /// </summary>
        /// <value>BorderWidth</value>
        /// <returns>Width</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Unit BorderWidth
        {
            get
            {
                return base.BorderWidth;
            }
            set
            {
                base.BorderWidth = value;
            }
        }

        /// <summary>
        /// override Height
        /// </summary>
        /// <value>Height</value>
        /// <returns>Height</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Unit Height
        {
            get
            {
                return base.Height;
            }
            set
            {
                base.Height = value;
            }
        }

        /// <summary>
        /// override Width
        /// </summary>
        /// <value>Width</value>
        /// <returns>Base width</returns>
        /// <remarks></remarks>
        [Browsable(false)]
        public override Unit Width
        {
            get
            {
                return base.Width;
            }
            set
            {
                base.Width = value;
            }
        }

        #endregion Properties - CSS for Accessibility

        #region properties

        /// <summary>
        /// Gets or sets the display style.
        /// </summary>
        /// <value>The display style.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue (DisplayStyles.Horizontal)]
        [Description("Indicate how to display the breadcrumb trail: horizontally or vertically. The default is Horizontal.")]
        public DisplayStyles DisplayStyle
        {
            get
            {
                return _displayStyle;
            }

            set
            {
                if (value != _displayStyle)
                {
                    this.SetDirty();
                    _displayStyle = value;
                    this.DesignTimeFill();
                }
            }
        }
        protected DisplayStyles _displayStyle = DisplayStyles.Horizontal;

        /// <summary>
        /// Gets or sets the separations between Items.
        /// </summary>
        /// <value>The separations between Items.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(" > ")]
        [Description("Enter one or more characters to separate the items in a breadcrumb trail.")]
        public string separator
        {
            get
            {
                // An empty backing field falls back to " >> ", which differs from the " > " field
                // default and DefaultValue.
                if (this._separator != string.Empty)
                {
                    // The value is stored encoded and decoded on read, so callers always get the
                    // raw characters they set.
                    return System.Web.HttpUtility.HtmlDecode(_separator);
                }
                else
                {
                    return " >> ";
                }
            }
            set
            {
                _separator = EkFunctions.HtmlEncode(value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the type of target to use for the URL used when the user
        /// clicks on the breadcrumb trail.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the link.")]
        public EkWebControl.ItemLinkTargets LinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }

            set
            {
                this.SetDirty();
                _itemLinkTarget = value;
                this.DesignTimeFill();
            }
        }

        #region DefaultContentID
        /// <summary>
        /// Gets or sets the Content ID and displays the breadcrumb trail for the
        /// folder in which the content resides. If no ID is given, defaults to root.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Editor(typeof(ContentBlockUITypeEditor),typeof(UITypeEditor))]
        [DefaultValue(0)]
        [Description("Gets or sets the Content ID and displays the breadcrumb trail for the folder in which the content resides.")]
        public long DefaultContentID
        {
            get
            {
                return _DefaultContentID;
            }

            set
            {
                // IDs rejected by IsValid are ignored silently, leaving the previous value in
                // place.
                if (value != _DefaultContentID && IsValid(value))
                {
                    this.SetDirty();
                    _DefaultContentID = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the default folder ID.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Editor(typeof(DefaultFolderIDUITypeEditor),typeof(UITypeEditor))]
        [DefaultValue("0")]
        [Browsable(true)]
        [Description("The folder ID for which you want the breadcrumb trail to display. If a DefaultContentID is given then it overrides this property.")]
        public long DefaultFolderID
        {
            get
            {
                return _DefaultFolderID;
            }
            set
            {
                if (_DefaultFolderID != value)
                {
                    _DefaultFolderID = value;
                    this.SetDirty();
                    this.DesignTimeFill();
                }
            }
        }

        #endregion

        #region DisplayStyle
        /// <summary>
        /// Gets or sets the XSLT style sheet for the breadcrumb to use.
        /// </summary>
        /// <returns></returns>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("The Xslt to use to render the control (optional)")]
        [TypeConverter(typeof(XsltFolderBreadTypeConverter))]
        [DefaultValue("Default")]
        [Personalizable()]
        [Browsable(true)]
        public override string DisplayXslt
        {
            get
            {
                return _displayXslt;
            }

            set
            {
                if (_displayXslt != value)
                {
                    this.SetDirty();
                    _displayXslt = value;
                    this.DesignTimeFill();
                }
            }
        }
        #endregion

        #region DynamicParameter
        /// <summary>
        /// Gets or sets the dynamic parameter.
        /// </summary>
        /// <value>The dynamic parameter.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Gets or Sets the QueryString parameter to read a Content ID dynamically - Set to \"Use Default\" if you wish to always display the default ContentID (static.)")]
        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [DefaultValue("None - Use Default")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                this.SetDirty();
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
                this.DesignTimeFill();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [add content title to breadcrumb].
        /// </summary>
        /// <value>If this property is TRUE, adds the current content item title to the breadcrumb list.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("True - adds the current content item title to the breadcrumb list.  False - shows only the breadcrumb data set in the content's containing folder.  Default is FALSE.")]
        [DefaultValue(false)]
        [Browsable(true)]
        public bool AddContentTitleToBreadcrumb { get; set; }
        #endregion DynamicParameter

        #region Static
        /// <summary>
        /// Gets the static.
        /// </summary>
        /// <value>The static.</value>
        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection dArray = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
                // Static when the parameter is blank or equals the converter's second standard
                // value, the "use default" entry. The indexing needs that converter to offer at
                // least two values.
                if (dArray[1].ToString() == this.DynamicParameter.Trim() || this.DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        #endregion Static
        #region Mode
        /// <summary>
        /// Gets or sets the mode.
        /// </summary>
        /// <value>The mode.</value>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Set to \"display only\" mode to render items in the Trail without adding links to it.")]
        [DefaultValue(Modes.Normal)]
        public Modes Mode
        {
            get
            {
                return _mode;
            }

            set
            {
                _mode = value;
            }
        }
        #endregion Mode
        #endregion properties

        #region Members

        /// <summary>
        /// _mode
        /// </summary>
        private Modes _mode = Modes.Normal;

        /// <summary>
        /// _itemLinkTarget
        /// </summary>
        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        
        /// <summary>
        /// _separator
        /// </summary>
        private string _separator = " > ";

        /// <summary>
        /// _cssClassLink
        /// </summary>
        private string _cssClassLink = string.Empty;

        /// <summary>
        /// _currentPageIndicator
        /// </summary>
        private string _currentPageIndicator = string.Empty;

        /// <summary>
        /// _itemIconPath
        /// </summary>
        private string _itemIconPath = string.Empty;

        /// <summary>
        /// _itemIconAlt
        /// </summary>
        private string _itemIconAlt = string.Empty;

        /// <summary>
        /// _DefaultContentID
        /// </summary>
        private long _DefaultContentID = 0;

        /// <summary>
        /// _DefaultFolderID
        /// </summary>
        private long _DefaultFolderID = 0;
        
        /// <summary>
        /// _DynamicParameter
        /// </summary>
        private string _DynamicParameter = String.Empty;
        
        /// <summary>
        /// HasCalledCreateXml
        /// </summary>
        /// <value></value>
        /// <returns>HasCalledCreateXml</returns>
        /// <remarks></remarks>
        private bool HasCalledCreateXml = false;

        /// <summary>
        /// _nodes
        /// </summary>
        private SitemapPath[] _nodes;

        #endregion Members

        #region Construtor

        public FolderBreadcrumb()
        {
            this._displayXslt = "Default";
        }

        #endregion Construtor

        #region Members - Overrides the base class to render the control

        /// <summary>
        /// Overrides the base class method to Render the control
        /// </summary>
        /// <param name="writer">Filled HTML Text Writer</param>
        /// <remarks></remarks>
        protected override void RenderContents (HtmlTextWriter writer)
        {
            try
            {
                bool bReload = false;
                // Remember whether Text was empty before Fill, so text built only for this render
                // is cleared afterwards and rebuilt next time.
                if (this.Text.Trim() == string.Empty)
                {
                    bReload = true;
                }
                this.Fill();
                if (!this.Hide)
                {
                    writer.Write (this.Wrap (this.Text));
                }
                else if (DesignTime)
                {
                    // When hidden, a fixed label is written in place of the trail in the designer only.
                    writer.Write ("Folder Breadcrumb");
                }
                if (bReload)
                {
                    ClearText();
                }

                base.RenderContents (writer);
            }
            catch (Exception ex)
            {
                // The exception text is written only in the designer, after ErrorNotice.
                if (DesignTime)
                {
                    writer.Write (base.ErrorNotice);
                    writer.Write (ex.ToString());
                }
            }
        }

        #endregion Members - Overrides the base class to render the control

        #region GetContentID

        /// <summary>
        /// Gets the ID of the content.
        /// </summary>
        /// <returns>ID of the content</returns>
        private long GetContentID()
        {
            // The designer has no request, so it always uses the static default ID.
            if (DesignTime)
            {
                return DefaultContentID;
            }

            if (Static)
            {
                return DefaultContentID;
            }
            else
            {
                return GetDynamicContentID();
            }
        }

        /// <summary>
        /// Gets the dynamic content ID.
        /// </summary>
        /// <returns>Dynamic content id.</returns>
        /// <remarks>Parses the URL and searches for the specified parameter.</remarks>
        private long GetDynamicContentID()
        {
            long iRetVal;

            try
            {
                // A missing, non-numeric or overflowing query value falls back to DefaultContentID
                // instead of failing the render.
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    iRetVal = System.Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    iRetVal = DefaultContentID;
                }
            }
            catch
            {
                iRetVal = DefaultContentID;
            }

            return iRetVal;
        }

        #endregion GetContenID

        #region IEkDataWidget Members

        /// <summary>
        /// Fill this instance.
        /// </summary>
        public override void Fill()
        {
            _FillCount += 1;
            // Data is reloaded and output rebuilt only when a property changed and CallBackCheck
            // allows it; SetClean runs either way.
            if (this.Dirty && this.CallBackCheck())
            {
                this.ReadAll();
                this.BuildOutput();
            }

            this.SetClean();
        }

        /// <summary>
        /// Reads all.
        /// </summary>
        private void ReadAll()
        {
            bool bContent = true;
            long ContentId = GetContentID();

            // An ID of 0 means no content was chosen, so the folder ID is used and bContent stays
            // true. A nonzero ID is treated as content and the folder setting is ignored. For
            // example, content 0 with folder 12 builds the trail for folder 12.
            if (ContentId == 0)
            {
                ContentId = _DefaultFolderID; // assume folderid and content doesn't matter
            }
            else
            {
                bContent = false; // assume content and folderid is irrelevant...
            }
            if (!DesignTime)
            {
                // No data call at design time; _nodes stays null and BuildOutput shows a
                // placeholder.
                _nodes = Connection.GetFolderBreadcrumbPath(ContentId, bContent, LanguageID, AddContentTitleToBreadcrumb);
            }
            else
            {
                _nodes = null;
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Builds the output.
        /// </summary>
        /// <remarks></remarks>
        protected override void BuildOutput ()
        {
            try
            {
                if (!DesignTime)
                {
                    // DisplayOnly mode renders the trail as plain text with no links.
                    bool _includeLinks = Mode == Modes.Normal;

                    // Only the exact string "Default" uses the built-in HTML renderer; any other
                    // value is treated as a stylesheet for GetDisplayString.
                    if (DisplayXslt == "Default")
                    {
                        Text = this.Connection.RenderFolderBreadcrumbHtml(this._nodes, this.separator, _includeLinks, 
                            this.LinkTarget.ToString(), this.DisplayStyle.Equals(DisplayStyles.Vertical), 
                            this.Page.Request.RawUrl.ToString());
                    }
                    else
                    {
                        // The XML document must be built before GetDisplayString can transform it.
                        CreateXml();
                        Text = GetDisplayString()   ;
                    }
                }
                else
                {
                    this.Text = this.DesignTimeParse ("FolderBreadcrumb[ID=" + DefaultContentID + "]");
                }
            }
            catch
            {
                // Any failure while building falls back to the placeholder text instead of
                // throwing during render.
                this.Text = this.DesignTimeParse ("FolderBreadcrumb[ID=" + DefaultContentID + "]");
            }

            // Whitespace-only output is normalised to empty so RenderContents treats it as nothing
            // rendered.
            if (this.Text.Trim() == string.Empty)
            {
                this.Text = string.Empty;
            }
        }

        /// <summary>
        /// Gets or sets the XML doc.
        /// </summary>
        /// <value></value>
        /// <returns>XmlDoc</returns>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // The document is built once per instance; later reads return the cached document
                // even if properties changed.
                if (!HasCalledCreateXml)
                {
                    CreateXml();
                }
                return _Doc;
            }
            set
            {
                this.SetDirty();
                _Doc = value;
            }
        }

        /// <summary>
        /// Creates the XML.
        /// </summary>
        /// <remarks></remarks>
        protected override void CreateXml()
        {
            // Loads nodes on demand when XmlDoc is read before any Fill, but only on the first
            // call, so a failed load is not retried.
            if (!DesignTime && _nodes == null && !HasCalledCreateXml)
            {
                Fill();
            }

            try
            {
                // Builds only into an empty document, so repeat calls never duplicate entries. An
                // empty or null node list leaves the document empty.
                if (_nodes != null && _nodes.Length > 0 && _Doc.InnerXml == "")
                {
                    StringBuilder sb = new StringBuilder ();
                    sb.Append ("<FolderBreadcrumb>");
                    foreach (SitemapPath node in _nodes)
                    {
                        sb.Append ("<entry>");
                        sb.Append ("<folderid>" + node.FolderId.ToString() + "</folderid>");
                        sb.Append ("<language>" + node.Language.ToString() + "</language>");
                        sb.Append ("<order>" + node.Order.ToString() + "</order>");
                        // Title and URL are escaped so markup characters in them keep the XML well
                        // formed; any error is caught and kept in _Error.
                        sb.Append ("<title>" + System.Security.SecurityElement.Escape(node.Title) + "</title>");
                        sb.Append ("<url>" + System.Security.SecurityElement.Escape(node.Url) + "</url>");
                        sb.Append ("</entry>");
                    }
                    sb.Append ("</FolderBreadcrumb>");
                    _Doc.InnerXml = sb.ToString();
                }
            }
            catch (Exception ex)
            {
                _Error = ex.Message;
            }
            finally
            {
                // Set even when building fails, so XmlDoc does not retry on every read.
                HasCalledCreateXml = true;
            }
        }

        #endregion Methods
    }

    /// <summary>
    /// XsltFolderBreadTypeConverter
    /// </summary>
    internal class XsltFolderBreadTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Gets the standard values.
        /// </summary>
        /// <param name="context">Type Descriptor Context</param>
        /// <returns>Standard values</returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(System.ComponentModel.ITypeDescriptorContext context)
        {
            // "Default" selects the built-in renderer; the second entry is a prompt to replace
            // with a stylesheet path.
            return new TypeConverter.StandardValuesCollection(new [] { "Default", "(Path To Custom Xslt)" });                
        }
    }
}
