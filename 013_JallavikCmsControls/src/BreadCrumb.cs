#region using

using System;
using System.Collections;
using System.Text;
using System.Web.UI;
using System.ComponentModel;
using System.Web.UI.WebControls;

#endregion using

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Page control that records each visited URL in a per-session list and renders the most recent
    /// entries as links. Revisiting a URL already in the list cuts the list back to that entry.
    /// </summary>
    [ToolboxData("<{0}:BreadCrumb runat=server></{0}:BreadCrumb>"),
        DefaultProperty("DisplayTitle")]

    public class BreadCrumb : EkWebControl
    {
        #region Designer

        /// <summary>
        /// Holds the XML copy of the trail that GenerateTrail_HTML loads on every run, so it is
        /// replaced whenever markup is generated.
        /// </summary>
        [Browsable(false)]
        public System.Xml.XmlDocument XmlDoc
        {
            get
            {
                return _Doc;
            }
            set
            {
                SetDirty();
                _Doc = value;
            }
        }
        #endregion Designer

        #region "Properties"


        /// <summary>
        /// The style of Trail to use.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The style of Trail to use."),
        DefaultValue(DisplayStyles.Horizontal)
        ]
        public BreadCrumb.DisplayStyles DisplayStyle
        {
            get
            {
                return _displayStyle;
            }

            set
            {
                // Assigning the same style is ignored, so it does not mark the control dirty or
                // refresh the design preview.
                if (value != _displayStyle)
                {
                    SetDirty();
                    _displayStyle = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The separator between links in the trail.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The separator between links in the trail."),
        DefaultValue(" > ")
        ]
        public string separator		//" > "
        {
            get
            {
                return this._separator;
            }
            set
            {
                // The value is HTML-encoded once here and later written raw. Reading it back
                // returns the encoded form, so assigning that back encodes it a second time.
                this._separator = Jallavik.Cms.Common.EkFunctions.HtmlEncode(value);
            }
        }

        /// <summary>
        /// Set this value to show it against the current page.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Set this value to show it against the current page."),
        DefaultValue("")
        ]
        public string CurrentPageIndicator
        {
            get
            {
                return this._currentPageIndicator;
            }
            set
            {
                this._currentPageIndicator = value;
            }
        }

        /// <summary>
        /// Specify the display text for the current page link in the trail.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Specify the display text for the current page link in the trail."),
        DefaultValue("")
        ]
        public string DisplayTitle
        {
            get
            {
                return _displayTitle;
            }
            set
            {
                SetDirty();
                _displayTitle = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// This is the "alt" value that will be assigned to your item icon.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("This is the \"alt\" value that will be assigned to your item icon."),
        DefaultValue("")
        ]
        public string IconAlt
        {
            get
            {
                return this._itemIconAlt;
            }
            set
            {
                SetDirty();
                this._itemIconAlt = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// Use image instead of the DisplayTitle. This path must be relative to the web root.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Use image instead of the DisplayTitle. This path must be relative to the web root."),
        DefaultValue("")
        ]
        public string IconPath
        {
            get
            {
                return this._itemIconPath;
            }
            set
            {
                SetDirty();
                this._itemIconPath = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// The target attribute of the link.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The target attribute of the link."),
        DefaultValue(ItemLinkTargets._self)
        ]
        public ItemLinkTargets LinkTarget
        {
            get
            {
                return this._itemLinkTarget;
            }
            set
            {
                SetDirty();
                this._itemLinkTarget = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// Gets or Sets the content ID for BreadCrumb display title.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Gets or Sets the content ID for BreadCrumb display title."),
        DefaultValue(0),
        Editor(typeof(ContentBlockUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
        ]
        public long DefaultContentID
        {
            get
            {
                return this._DefaultContentID;
            }
            set
            {
                // A value that is unchanged, or that IsValid rejects, is ignored without any
                // error.
                if (value != this._DefaultContentID && IsValid(value))
                {
                    SetDirty();
                    this._DefaultContentID = value;
                    DesignTimeFill();
                }
            }
        }

		/// <summary>
		/// Gets or Sets the metadata of the content block for BreadCrumb display title.
		/// If not specified it will use content block title.
		/// </summary>
        [
		Bindable(true),
		Category("Jallavik"),
		Description("Gets or Sets the metadata of the content block for BreadCrumb display title. If not specified it will use content block title."),
		DefaultValue(" -None -"),
        Editor(typeof(MetaDataUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
		]
		public string MetadataName
		{
			get
			{
				return this._MetadataName;
			}
			set
			{
				if (value != this._MetadataName)
				{
					SetDirty();
					this._MetadataName = value;
					DesignTimeFill();
				}
			}
		}

        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Content ID dynamically. Set to "Use Default" if you wish to always display the default ContentID (static.)
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Gets or Sets the QueryString parameter to read a Content ID dynamically. Set to \"Use Default\" if you wish to always display the default ContentID (static.)"),
        DefaultValue("None - Use Default"),
        TypeConverter(typeof(DynamicContentIDTypeConverter))
        ]
        public string DynamicParameter
        {

            get
            {
                return this._DynamicParameter;
            }
            set
            {
                // This check runs before the value is stored, so a rejected value leaves the old
                // parameter in place.
                CheckForSpecialChars("Dynamic Parameter", value);
                SetDirty();
                this._DynamicParameter = value;
                DesignTimeFill();
            }
        }

        /// <summary>
        /// The maximum number of items to display in the Breadcrumb Trail. (0 = Unlimited)
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The maximum number of items to display in the Breadcrumb Trail. (0 = Unlimited)"),
        DefaultValue(5)
        ]
        public int MaxItems
        {
            get
            {
                return this._maxItems;
            }
            set
            {
                // Zero means no limit. In design time the preview shows MaxItems - 1 sample items,
                // so a value of 0 or 1 shows none.
                this._maxItems = value;
            }
        }

        /// <summary>
        /// Indicates if the last item in the Breadcrumb Trail is linked.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Indicates if the last item in the Breadcrumb Trail is linked."),
        DefaultValue(false)
        ]
        public bool LinkLastItem
        {
            get
            {
                return this._linkLastItem;
            }
            set
            {
                this._linkLastItem = value;
            }
        }

        /// <summary>
        /// Set to "display only" mode to render items in the Trail without adding links to it.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Set to \"display only\" mode to render items in the Trail without adding links to it."),
        DefaultValue(Modes.Normal)
        ]
        public Modes Mode
        {
            get
            {
                return this._mode;
            }
            set
            {
                this._mode = value;
            }
        }

        [Browsable(false)]
        public override FontInfo Font
        {
            get
            {
                return base.Font;
            }
        }


        [Browsable(false)]
        public override System.Drawing.Color ForeColor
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

        [Browsable(false)]
        public override System.Drawing.Color BackColor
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

        [Browsable(false)]
        public override  System.Drawing.Color BorderColor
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
        #endregion "Properties"

        #region "Methods"
        /// <summary>
        /// Called by the Jallavik server controls to set all the properties.
        /// </summary>
        public override void Fill()
        {
            // Fill runs only when the control is dirty and CallBackCheck passes. SetClean always
            // follows, so a second Fill in the same request does nothing unless a property changes
            // in between.
            base._FillCount++;
            if (Dirty == true && CallBackCheck() == true)
            {
                ReadAll();
                BuildOutput();
            }
            SetClean();
        }

        /// <summary>
        /// Creates the trail and generates markup
        /// </summary>
        private void ReadAll()
        {
            // The session trail is updated only at run time. Design time works from sample items
            // produced in GetRenderData.
            if (!base.DesignTime)
            {
                BuildTrail();
            }
            // Both styles produce the same markup here. GenerateTrail_HTML checks DisplayStyle
            // itself to place the separators.
            switch (DisplayStyle)
            {
                case DisplayStyles.Vertical: case DisplayStyles.Horizontal:
                    this.Text = GenerateTrail_HTML();
                    break;
            }
        }

        /// <summary>
        /// Verifies the rendered markup was generated.
        /// </summary>
        protected override void BuildOutput()
        {
            // Text made only of whitespace is reduced to empty, so the check in Render treats it
            // as "nothing built yet".
            if (this.Text.Trim() == string.Empty)
            {
                this.Text = string.Empty;
            }
        }

        /// <summary>
        /// Standard ASP.NET render method writes the html to the browser
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            try
            {
                // Record whether Text was empty before Fill, so that only text this call produced
                // is cleared afterwards. Text supplied from outside is kept.
                bool bMade = false;
                if (this.Text.Trim() == string.Empty) // See if there is any actual output in the text field yet
                {
                    bMade = true;
                }

                // When Fill is skipped because the control is clean, Text stays as it was before.
                Fill(); // Let's Assume we have to create our display.

                if (!base.Hide)
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("BreadCrumb[ID=" + this.ID + "]"));
                }
                if (bMade == true) // You can only clear what we built.
                {
                    // Clearing text that was generated during this render means the next render
                    // rebuilds it from the current trail.
                    this.ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // At run time the exception is swallowed and the control renders nothing. Only the
                // designer shows the error details, HTML-encoded.
                if (DesignTime)
                {
                    writer.Write(ErrorNotice);
                    writer.Write(Jallavik.Cms.Common.EkFunctions.HtmlEncode(ex.ToString()));
                }
            }
        }

        /// <summary>
        /// Returns the display title by first checking BreadCrumb.DisplayTitle property.
        /// If this property is empty then returns the title from the following order:
        /// 1. Content title for content block that has DefaultContentID.
        /// 2. Content title of the metadata, if MetdataName is not empty, for the content block that has DefaultContentID.
        /// </summary>
        /// <returns></returns>
        private string GetDisplayTitle()
        {
            // An explicit DisplayTitle takes priority and skips any content lookup.
            if (DisplayTitle != string.Empty)
            {
                return DisplayTitle;
            }

            long id = 0;
			bool isMetadataName = false;

            id = this.GetContentID();

			// Content ID 0 means no content is configured. This covers a query value that is
			// missing or cannot be parsed when the default is also 0.
			if (id == 0)
			{
				return "Title Not Specified!";
			}

			// When MetadataName is set, the metadata value replaces the content title. No attempt
			// is made to fall back to the title.
			if (MetadataName != string.Empty)
			{
				isMetadataName = true;
			}

			if (isMetadataName)
			{
				Jallavik.Cms.CustomAttributeList result = this.Connection.GetContentMetadata(id);

				// A null attribute list returns the placeholder. The named entry itself is not
				// checked before its Value is read.
				if (result.AttributeList != null)
				{
					return result[MetadataName].Value.ToString();
				}
				else
				{
					return "Title Not Specified!";
				}
			}
			else
			{
				return this.Connection.GetContentTitle(id);
			}
        }

        /// <summary>
        /// Creates the (server state) trail array.
        /// </summary>
        private void BuildTrail()
        {
            ArrayList TrailArray;
            int itemExists = -1;

            // The first visit in a session starts a new list. Later visits change the list held in
            // session in place and store it back.
            if (this.Page.Session[this.SessionKey] == null)
            {
                TrailArray = new ArrayList();
            }
            else
            {
                TrailArray = (ArrayList)this.Page.Session[this.SessionKey];
            }
            BreadCrumbItem item = new BreadCrumbItem();
            // Every field is set before the duplicate search and before the item goes into the
            // list.
            item.DisplayTitle = GetDisplayTitle();
            item.IconPath = IconPath;
            item.IconAlt = IconAlt;
            item.Target = LinkTarget.ToString();
            item.RawUrl = this.Page.Request.RawUrl;

            // This sets a static flag shared by every BreadCrumbItem in the application domain,
            // not only this control's items.
            BreadCrumbItem.CaseSensitiveUrlComparison = _caseSensitiveUrlComparison;
            // Matching uses RawUrl only, with an exact case-sensitive string comparison, and the
            // last match wins. The static flag affects Equals, not this search.
            itemExists = this.Contains(TrailArray, item);

            if (itemExists != -1)
            {
                // Putting the new item in the found slot updates its title and icon, and is needed
                // before IndexOf can locate it.
                TrailArray[itemExists] = item;
                // Check to see if there are items after this one - if so, lop them off.
                int comparePoint = (TrailArray.IndexOf(item) + 1);
                int removeIndex = (TrailArray.Count - comparePoint);
                TrailArray.RemoveRange(comparePoint, removeIndex);
            }
            else
            {
                item.RawUrl = this.Page.Request.RawUrl;

                TrailArray.Add(item);
            }

            // Storing back is needed for a newly created list. For an existing list it stores the
            // same reference again.
            this.Page.Session[this.SessionKey] = TrailArray;
        }

        /// <summary>
        /// Generates the markup for the breadcrumb trail.  For example:
        ///  &lt;div name="BreadCrumb1_Div" id="BreadCrumb1_Div" class="hbreadcrumb"&gt;<br/>
        ///  &lt;img src="/images/ui/icons/bullet_breadcrumb.png" alt="Breadcrumb" /&gt;
        ///    &lt;a target="_self"&gt;Home > &lt;/a&gt;<br/>
        ///    &lt;a href="/Default.aspx" target="_self"&gt;Home&lt;/a&gt;<br/>
        /// &lt;/div&gt; <br/>
        /// </summary>
        /// <remarks>Sample Call: BreadCrumb.GenerateTrail_HTML</remarks>
        /// <returns>HTML string for use with Text property</returns>
        public string GenerateTrail_HTML()
        {
            //make the xml in the background
            StringBuilder sb = new StringBuilder();
            // The HTML goes to this writer while sb builds a matching XML document for XmlDoc.
            // Both are filled in the same loop.
            System.IO.StringWriter siteapitw = new System.IO.StringWriter();
            System.Web.UI.HtmlTextWriter tw = new System.Web.UI.HtmlTextWriter(siteapitw);
            try
            {

                ArrayList BreadCrumbData = GetRenderData();
                if (WrapTag != "")
                {
                    tw.WriteBeginTag(WrapTag);
                    tw.WriteAttribute("id", this.ID + "_" + WrapTag);
                }
                else
                {
                    tw.WriteBeginTag("div");
                    tw.WriteAttribute("name", this.ID + "_Div");
                    tw.WriteAttribute("id", this.ID + "_Div");
                }
                // The XML root is started after the opening tag, but it does not depend on the
                // HTML.
                sb.Append("<BreadCrumb>");
                if (this.CssClass.Trim().Length > 0)
                {
                    tw.WriteAttribute("class", this.CssClass);
                }
                tw.Write(">");
                tw.WriteLine();
                foreach (BreadCrumbItem item in BreadCrumbData)
                {
                    // IndexOf relies on Equals, so an earlier item with identical fields would
                    // report the wrong position. The last-item checks below use the same lookup.
                    int currentPos = BreadCrumbData.IndexOf(item);
                    sb.Append("<item>");
                    sb.Append("<title>" + NormalizeXml(item.DisplayTitle) + "</title>");
                    if (item.IconPath.Trim().Length > 0)
                    {
                        tw.WriteBeginTag("img");
                        tw.WriteAttribute("src", item.IconPath);
                        tw.WriteAttribute("alt", item.IconAlt);
                        tw.Write(" />");
                        sb.Append("<image src=\"" + NormalizeXml(item.IconPath) + "\" alt=\"" + NormalizeXml(item.IconAlt) + "\" />");
                    }

                    // The last item is not linked unless LinkLastItem is set. Outside display-only
                    // mode it still gets an anchor with no href, so the closing tag below has a match.
                    if (currentPos == (BreadCrumbData.Count - 1) && !LinkLastItem)
                    {
                        // In the vertical style the separator comes before each item, rather than
                        // between items as in the horizontal style.
                        if (this.DisplayStyle == DisplayStyles.Vertical)
                        {
                            if (this.Mode != Modes.DisplayOnly)
                            {
                                tw.WriteFullBeginTag("a");
                            }
                            tw.Write(this.separator);
                            if (this.Mode != Modes.DisplayOnly)
                            {
                                tw.WriteEndTag("a");
                            }
                        }
                        if (this.Mode != Modes.DisplayOnly)
                        {
                            tw.WriteFullBeginTag("a");
                        }
                        // Titles are HTML-encoded here. The icon path and alt are written through
                        // WriteAttribute without encoding, and the separator is already encoded.
                        tw.Write(Jallavik.Cms.Common.EkFunctions.HtmlEncode(item.DisplayTitle));

                    }
                    else // we have more pages
                    {
                        if (this.DisplayStyle == DisplayStyles.Vertical)
                        {
                            if (this.Mode != Modes.DisplayOnly)
                            {
                                tw.WriteFullBeginTag("a");
                            }
                            tw.Write(this.separator);
                            if (this.Mode != Modes.DisplayOnly)
                            {
                                tw.WriteEndTag("a");
                            }
                        }

                        // DisplayOnly skips the anchor and its entry in the XML, leaving plain
                        // title text.
                        if (this.Mode != Modes.DisplayOnly)
                        {
                            tw.WriteBeginTag("a");
                            tw.WriteAttribute("href", item.RawUrl, true);
                            tw.WriteAttribute("target", item.Target, true);
                            tw.Write(">");
                            sb.Append("<link href=\"" + NormalizeXml(item.RawUrl) + "\" target=\"" + NormalizeXml(item.Target) + "\" />");
                        }
                        tw.Write(Jallavik.Cms.Common.EkFunctions.HtmlEncode(item.DisplayTitle));
                    }

                    // The indicator is written raw, after the title and inside the anchor when one
                    // is present.
                    if (BreadCrumbData.IndexOf(item) == (BreadCrumbData.Count - 1) && CurrentPageIndicator.Trim().Length > 0)
                    {
                        tw.Write(this.CurrentPageIndicator);
                    }

                    if (this.Mode != Modes.DisplayOnly)
                    {
                        tw.WriteEndTag("a");
                    }

                    // Horizontal style puts a separator after every item except the last. Vertical
                    // style, and the last item in either style, ends with a line break instead.
                    if (currentPos < (BreadCrumbData.Count - 1) && DisplayStyle != DisplayStyles.Vertical)
                    {
                        if (this.Mode != Modes.DisplayOnly)
                        {
                            tw.WriteFullBeginTag("a");
                        }
                        tw.Write(this.separator);
                        if (this.Mode != Modes.DisplayOnly)
                        {
                            tw.WriteEndTag("a");
                        }
                    }
                    else
                    {
                        tw.Write("<br />");
                    }

                    sb.Append("</item>");
                    tw.WriteLine();
                }

                if (WrapTag != "")
                {
                    tw.WriteEndTag(WrapTag);
                }
                else
                {
                    tw.WriteEndTag("div");
                }
                sb.Append("</BreadCrumb>");
                // This throws if the XML is not well formed. Titles and attributes pass through
                // NormalizeXml first.
                _Doc.LoadXml(sb.ToString());
            }
            catch (Exception ex)
            {
                // Rethrowing with "throw ex" resets the stack trace to this line.
                throw ex;
            }
            return siteapitw.ToString();
        }

        /// <summary>
        /// Returns an array list of current breadcrumb trail.
        /// </summary>
        /// <returns></returns>
        private ArrayList GetRenderData()
        {
            ArrayList TrailArray;

            if (DesignTime)
            {
                TrailArray = new ArrayList();
                // Design-time preview uses sample items with no URL, so they show the same title
                // and icon settings as the real trail would.
                for (int i = 0; i < this.MaxItems - 1; i++)
                {
                    BreadCrumbItem item = new BreadCrumbItem();
                    item.DisplayTitle = string.Format("Page{0}", i);
                    item.IconPath = IconPath;
                    item.IconAlt = IconAlt;
                    TrailArray.Add(item);
                }
            }
            else
            {
                // A session with no trail, for example when ResetTrail or BuildTrail has not run,
                // leaves this null and the Count check below throws.
                TrailArray = (ArrayList)this.Page.Session[this.SessionKey];
                if (TrailArray.Count > MaxItems && MaxItems != 0)
                {
                    ArrayList chopped = new ArrayList();
                    // we only want from myarray.Count - MaxItems to the end
                    for (int i = TrailArray.Count - MaxItems; i < TrailArray.Count; i++)
                    {
                        chopped.Add(TrailArray[i]);
                    }
                    return chopped;
                }
            }
            return TrailArray;
        }

        /// <summary>
        /// Clears the Breadcrumb Trail
        /// </summary>
        public void ResetTrail()
        {
            // Empties the list for this visitor only, under the same session key that BuildTrail
            // uses.
            this.Page.Session[SessionKey] = new ArrayList();
        }

        /// <summary>
        /// Replaces the current breadcrumb array with the new TrailData ArrayList.
        /// </summary>
        /// <param name="TrailData"></param>
        public void ResetTrail(ArrayList TrailData)
        {
            // The list is stored without being copied, so later changes the caller makes appear in
            // the trail. Entries must be BreadCrumbItem, otherwise rendering fails on the cast.
            this.Page.Session[this.SessionKey] = TrailData;
        }

        /// <summary>
        /// Completely resets the Trail and sets a
        /// new base item.
        /// </summary>
        /// <param name="item"></param>
        public void ResetTrail(BreadCrumbItem item)
        {
            ArrayList TrailData = new ArrayList();
            TrailData.Add(item);
            this.Page.Session[this.SessionKey] = TrailData;
        }

        /// <summary>
        /// Returns a specific BreadCrumbItem.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public BreadCrumbItem GetTrailItem(int index)
        {
            ArrayList TrailData = (ArrayList)this.Page.Session[this.SessionKey];
            // Indexes past the end return null. A negative index is not checked, and a missing
            // session list throws.
            if (index > TrailData.Count - 1)
            {
                return null;
            }
            BreadCrumbItem item = (BreadCrumbItem)TrailData[index];
            return item;
        }

        /// <summary>
        /// Parses the QueryString parameter for the ContentID, or specifically indicates that there is no dynamic parameter (use static Default!)
        /// </summary>
        /// <returns></returns>
        private long GetDynamicContentID()
        {
            try
            {
                if (this.Page.Request.QueryString[DynamicParameter] != null)
                {
                    // A value that is not numeric, or is out of range, throws and falls back to
                    // DefaultContentID through the catch.
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return DefaultContentID;
                }
            }
            catch
            {
                return DefaultContentID;
            }
        }

        /// <summary>
        /// Parses the current state of the control for whether it should pull a default ContentID, or a Dynamic GET Parameter ContentID
        /// </summary>
        /// <returns></returns>
        private long GetContentID()
        {
            if (DesignTime)
            {
                return DefaultContentID;
            }
            else
            {
                // Design time never reads the query string, because no request exists then.
                if (Static)
                {
                    return DefaultContentID;
                }
                else
                {
                    return GetDynamicContentID();
                }
            }
        }
        #endregion "Methods"

        #region "Properties"
        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter convert = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection valCol = new TypeConverter.StandardValuesCollection(convert.GetStandardValues());

                // The control is static when DynamicParameter is empty or equals the converter's
                // second standard value. That depends on the order of the values returned by
                // DynamicContentIDTypeConverter.
                if (valCol[1].ToString() == this.DynamicParameter.Trim() || this.DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Returns the index of a BreadCrumbItem within the specified ArrayList.
        /// </summary>
        /// <param name="TrailData"></param>
        /// <param name="newItem"></param>
        /// <returns></returns>
        private int Contains(ArrayList TrailData, BreadCrumbItem newItem)
        {
            int arrayIndex = -1;
            int myFoundPos = -1;
            foreach (BreadCrumbItem item in TrailData)
            {
                arrayIndex++;
                if (item.RawUrl == newItem.RawUrl)
                {
                    myFoundPos = arrayIndex;
                }
            }
            return myFoundPos;
        }
        #endregion

        #region "Variables"
        private DisplayStyles _displayStyle = DisplayStyles.Horizontal;
        /// <summary>
        /// Fixed key, so every BreadCrumb control in a session reads and writes the same trail.
        /// </summary>
        string SessionKey = "6CAAD0B2-9036-11D9-8BDE-F66BAD1E3F3A";
        private int _maxItems = 5;
        private string _cssClassLink = string.Empty;
        string _currentPageIndicator = string.Empty;
        string _displayTitle = "";
        string _divName = string.Empty;
        string _itemIconAlt = string.Empty;
        string _separator = " > ";
        string _itemIconPath = string.Empty;
        string _prefixCode = string.Empty;
        string _postfixCode = string.Empty;
        string _DynamicParameter = string.Empty;
        string _MetadataName = string.Empty;
        private System.Xml.XmlDocument _Doc = new System.Xml.XmlDocument();
        private BreadCrumb.ItemLinkTargets _itemLinkTarget;
        private BreadCrumb.Modes _mode;
        private bool _caseSensitiveUrlComparison;
        private bool _linkLastItem;
        private long _DefaultContentID;
        #endregion

        #region Enum

        /// <summary>
        /// Specifies the style of breadcrumb trail, vertical or horizontal
        /// </summary>
        public enum DisplayStyles
        {
            /// <summary>
            /// Specifies a vertical breadcrumb trail, </br>
            /// For example:
            /// home<br/>
            /// &nbsp;&nbsp;&nbsp;Products<br/
            /// >&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;Monitors<br/>
            /// </summary>
            Vertical,
            /// <summary>
            /// Specifies a horizontal breadcrumb trail.
            /// For example:
            /// home&nbsp; >&nbsp;Products&nbsp;>&nbsp;Monitors
            /// </summary>
            Horizontal
        }

        /// <summary>
        /// Specifies the link target.  
        /// </summary>
        public enum ItemLinkTargets
        {
            /// <summary>
            /// Specifies the target _self.
            /// </summary>
            _self,
            /// <summary>
            /// Specifies the target _top.
            /// </summary>
            _top,
            /// <summary>
            /// Specifies the target _blank.
            /// </summary>
            _blank,
            /// <summary>
            /// Specifies the target _parent.
            /// </summary>
            _parent
        }

        /// <summary>
        /// Specifies the mode for Breadcrumb control
        /// </summary>
        public enum Modes
        {
            /// <summary>
            /// Specifies links are displayed along with item name.
            /// </summary>
            Normal,
            /// <summary>
            /// Only item name displayed, no link.
            /// </summary>
            DisplayOnly //render text only; no links generated
        }
        #endregion
    }
}
