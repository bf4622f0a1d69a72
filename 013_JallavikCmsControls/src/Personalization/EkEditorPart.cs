/*
 * Supplies the web-part editor pane that points a personalization web part at a CMS item (content,
 * form, blog, calendar, collection, folder or forum), or, for the RSS aggregator, at a URL and an
 * item count. SyncChanges type-tests the edited part, reads its current settings and builds the
 * matching input controls. ApplyChanges runs the same tests and copies the posted form values back
 * onto the part. Each Sync and Apply helper returns false when the part is not its type, so the
 * first match handles it. Items are picked in a popup window whose script, registered at
 * pre-render, writes the picked id into a hidden identity field and the title into a span. The
 * names of generated inputs are kept in view state so their posted values can be found on the next
 * request.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Jallavik.Cms;
using Jallavik.Cms.Personalization;

namespace Jallavik.Cms.Controls.Personalization
{
    internal class EkEditorPart : System.Web.UI.WebControls.WebParts.EditorPart
    {
        /// <summary>
        /// The part being edited, set by GetGenericWebPart. Every Sync and Apply helper type-tests
        /// this field.
        /// </summary>
        WebPart wp = null;

        /// <summary>
        /// These strings serve both as control IDs and as view-state keys. A view-state entry maps
        /// a key to a generated control's posted name, so the value can be read back from
        /// Request.Form.
        /// </summary>
        private const string IdentityDynamicParameter = "__EkDynamicParameterValue";
        private const string IdentityStringValue = "__EkPersonalizationEditValue";
        private const string ElementTitle = "__EkElementTitle";
        private const string DynamicParameterValue = "__EkDynamicParameterValue";
        private const string DisplayValue = "__EkDisplayValue";
        private const string CalendarDisplayValue = "__EkCalendarDisplayValue";
        private const string ContentListDisplayValue = "__EkContentListDisplayValue";
        private const string MaxItemsValue = "__EkMaxItemsValue";

        /// <summary>
        /// Set by each Sync helper. It is read by AddContentSelector to pick the selector kind, and
        /// at render time to pick the title and label.
        /// </summary>
        private EkControlType CurrentControlType;
        private string PropertyDescription;
        /// <summary>
        /// The "..." button built by AddContentSelector. It must exist before AddSpecificSelector
        /// attaches its click script.
        /// </summary>
        private HtmlInputButton _inputControl = null;
        /// <summary>
        /// Title-span markup set by SetElementTitle. It must be set before AddContentSelector
        /// copies it into the control tree.
        /// </summary>
        private string _elementTitleValue;

        /// <summary>
        /// Holds the ClientID of the dynamic-parameter textbox. It is also stored in view state for
        /// GetDynamicParameterValue.
        /// </summary>
        private string dp_key = "";

        Jallavik.Cms.ContentAPI m_refContentApi = null;
        Jallavik.Cms.CalendarAPI m_refCalendarApi = null;
        /// <summary>
        /// Folder and item context placed in the selection popup URL. The Sync helpers fill these
        /// values, and AddEkLoadChildPage reads them at pre-render.
        /// </summary>
        protected long StartingFolderID = 0;
        protected long ActiveFolderID = 0;
        protected long ItemID = 0;

        /// <summary>
        /// With the qualifier, the result is this control's ClientID, then "$", then the constant.
        /// Without it, the bare constant is returned, which is what the client script and the Apply
        /// helpers use.
        /// </summary>
        private string GetIdentityStringValue(bool AddControlQualifier)
        {
            if (AddControlQualifier)
            {
                return this.ClientID + "$" + IdentityStringValue;
            }
            else
            {
                return (IdentityStringValue);
            }
        }
        protected override void OnPreRender(EventArgs e)
        {
            // m_refContentApi is created in CreateChildControls, so this line depends on child
            // controls existing before pre-render.
            this.Page.ClientScript.RegisterClientScriptInclude(this.GetType(), "__ekMetaDataDefs", this.m_refContentApi.RequestInformationRef.ApplicationPath + "/java/metadata_associations.js");

            // The script block is registered under a fixed key for this type, so when several
            // editors share a page only the first registration is emitted.
            AddEkLoadChildPage();

            base.OnPreRender(e);
        }
        private void AddEkLoadChildPage()
        {
            long FolderID = 0;

            // ActiveFolderID wins only when it is non-zero and differs from StartingFolderID.
            // Example: Starting 5 and Active 12 give 12; Active 0 or Active 5 gives 5.
            if ((this.StartingFolderID != this.ActiveFolderID) && (ActiveFolderID != 0))
            {
                FolderID = this.ActiveFolderID;
            }
            else
            {
                FolderID = this.StartingFolderID;
            }
            StringBuilder sScriptBuilder = new StringBuilder();
            // __EkLoadChildPage opens SelectCreateContent.aspx in a 490 by 500 popup with
            // scrolling and resizing on. The URL passes the item, both folder ids, the content
            // language and the selector type as overrideType.
            sScriptBuilder.Append("function __EkLoadChildPage(cType) {\n");
            sScriptBuilder.Append("jsContentLanguage = '" + this.m_refContentApi.RequestInformationRef.ContentLanguage + "';\n");
            sScriptBuilder.Append("\t__EkPopUpWindow(\"" + this.m_refContentApi.RequestInformationRef.ApplicationPath + "/SelectCreateContent.aspx?ItemID=" + this.ItemID + "&StartingFolderID=" + this.StartingFolderID + "&FolderID=" + FolderID + "&rmadd=false&LangType=\"+jsContentLanguage+\"&browser=0&overrideType=\"+cType+\"\",\"SelectContent\", 490,500,1,1);");
            sScriptBuilder.Append("}\n");

            //Adds reference to this property.
            sScriptBuilder.Append("function ReturnChildValue(contentid,contenttitle,QLink, FolderID,LanguageID) {\n");
            // ReturnChildValue receives the picked item's id and title. It hides the frame
            // container, shows the title in the __EkElementTitle span and stores the id in the
            // hidden identity field that the Apply helpers read.
            sScriptBuilder.Append("__EkCloseChildPage();\n");
            sScriptBuilder.Append("document.getElementById(\"__EkElementTitle\").innerHTML = contenttitle;\n");
            sScriptBuilder.Append("document.getElementById(\"" + this.GetIdentityStringValue(false) + "\").value = contentid;\n");
            sScriptBuilder.Append("}\n");

            sScriptBuilder.Append("function __EkCloseChildPage()\n");
            sScriptBuilder.Append("{\n");
            sScriptBuilder.Append("var pageObj = document.getElementById(\"__EkFrameContainer\");\n");
            sScriptBuilder.Append("pageObj.style.display = \"none\";\n");
            sScriptBuilder.Append("pageObj.style.width = \"1px\";\n");
            sScriptBuilder.Append("pageObj.style.height = \"1px\";\n");
            sScriptBuilder.Append("}\n");

            sScriptBuilder.Append("function __EkPopUpWindow (url, hWind, nWidth, nHeight, nScroll, nResize) {\n");
            // nResize sets both the status bar and resizability. Passing 1 turns them on.
            sScriptBuilder.Append("var cToolBar = 'toolbar=0,location=0,directories=0,status=' + nResize + ',menubar=0,scrollbars=' + nScroll + ',resizable=' + nResize + ',width=' + nWidth + ',height=' + nHeight;\n");
            sScriptBuilder.Append("var popupwin = window.open(url, hWind, cToolBar);\n");
            sScriptBuilder.Append("return popupwin;\n");
            sScriptBuilder.Append("}\n");

            // The final true makes ASP.NET wrap the text in script tags.
            this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "__EkChildPageFunction", sScriptBuilder.ToString(), true);
        }

        /// <summary>
        /// Adds a hidden, 1-pixel, relatively positioned div holding an iframe straight to the page
        /// form. __EkCloseChildPage finds this div by its id. Any failure to add it, for example
        /// when Page.Form is null, is ignored.
        /// </summary>
        private void AddEkFrame()
        {
            StringBuilder sbHTMLBuilder = new StringBuilder();
            sbHTMLBuilder.Append("<div id=\"__EkFrameContainer\" style=\"DISPLAY: none; LEFT: 55px; WIDTH: 1px; POSITION: relative; TOP: 1px; HEIGHT: 1px\">\n");
            sbHTMLBuilder.Append("<iframe id=\"__EkChildPage\" name=\"__EkChildPage\" frameborder=\"yes\" marginheight=\"0\" marginwidth=\"0\" width=\"100%\" height=\"100%\" scrolling=\"auto\">\n");
            sbHTMLBuilder.Append("</iframe>");
            sbHTMLBuilder.Append("</div>");

            Literal frameLiteral = new Literal();
            frameLiteral.Text = sbHTMLBuilder.ToString();

            try
            {
                this.Page.Form.Controls.Add(frameLiteral); // Cached Frame Literal - must be added to form in Init Stage
            }
            catch
            {
            }
        }

        private void SetElementTitle(string val)
        {
            // The value is HTML-encoded because it is written raw through a Literal. The span id
            // must stay __EkElementTitle because ReturnChildValue writes into it by that id.
            _elementTitleValue = "<span id=\"__EkElementTitle\" name=\"__EkElementTitle\">" + HttpUtility.HtmlEncode(val) + "</span>&nbsp;&nbsp;";
        }

        private void AddSpecificSelector(string cType)
        {
            // A type containing "multiple" uses the collection-selection script with the
            // application path. Any other type opens the popup with cType as overrideType.
            if (cType.IndexOf("multiple") == -1)
            {
                // Returning false stops the button's default action, so only the script runs.
                _inputControl.Attributes.Add("onclick", "__EkLoadChildPage('" + cType + "');return false;");
            }
            else
            {
                _inputControl.Attributes.Add("onclick", "ek_personalization_clselect('" + this.m_refContentApi.RequestInformationRef.ApplicationPath + "');return (false);");
            }
        }
        private void AddContentSelector()
        {
            _inputControl = new HtmlInputButton();
            Literal Spanner = new Literal();
            _inputControl.Value = "...";
            // A control type without a case here, such as the RSS aggregator, gets a button with
            // no click handler.
            switch (CurrentControlType)
            {
                case EkControlType.ContentBlock:
                    AddSpecificSelector("content");
                    break;
                case EkControlType.FormBlock:
                    AddSpecificSelector("forms");
                    break;
                case EkControlType.Blog:
                    AddSpecificSelector("blog");
                    break;
                case EkControlType.ThreadedDiscussion:
                    AddSpecificSelector("forum");
                    break;
                case EkControlType.Calendar:
                    AddSpecificSelector("calendar");
                    break;
                case EkControlType.Collection:
                    AddSpecificSelector("collection");
                    break;
                case EkControlType.ListSummary:
                    AddSpecificSelector("folder");
                    break;
            }

            // The order of controls is title span, then button, then a line break.
            Spanner.Text = _elementTitleValue;
            this.Controls.Add(Spanner);

            this.Controls.Add(_inputControl);
            InsertBR();
        }

        private void InsertBR()
        {
            Literal BRLiteral = new Literal();
            BRLiteral.Text = "<br />";
            this.Controls.Add(BRLiteral);
        }

        // For adhoc controls that will be added here, but will get fulfilled to their true defination at a later stage
        private void AddHiddenIdentityStringValue(string val)
        {
            // The field's ID is the bare constant, and it is added to the page form rather than
            // inside this part. Its client id and posted name therefore stay the constant used by
            // ReturnChildValue and the Apply helpers.
            HiddenField hField = new HiddenField();
            hField.Value = val;
            hField.ID = IdentityStringValue;
            this.Page.Form.Controls.Add(hField); // Cached Hidden Fields - must be added to form in Init Stage
        }

        private void AddTextIdentityStringValue(string val)
        {
            // Used by the RSS Aggregator webpart - do not use for previously implemented Webpart fields.
            HtmlInputText EditorTextbox = new HtmlInputText();
            EditorTextbox.Value = val;
            EditorTextbox.MaxLength = 5; // This param only works for TextBox Instances
            EditorTextbox.ID = IdentityStringValue;
            this.Controls.Add(EditorTextbox);
        }

        private void AddLiteral(string val)
        {
            Literal EditorLiteral = new Literal();
            EditorLiteral.Text = val;
            this.Controls.Add(EditorLiteral);
        }
        /// <summary>
        /// Stores the textbox's UniqueID, which is its posted name, in view state under the given
        /// id. Example: after AddTextboxValue(url, IdentityStringValue), ApplyRssAggregator reads
        /// Request.Form[ViewState[IdentityStringValue]].
        /// </summary>
        private void AddTextboxValue(string val, string id)
        {
            HtmlInputText EditorTextbox = new HtmlInputText();
            EditorTextbox.Value = val;
            EditorTextbox.ID = id;
            this.Controls.Add(EditorTextbox);
            // This runs after the control is added, because UniqueID includes the naming-container
            // prefix only once the control is in the tree.
            this.ViewState.Add(id, EditorTextbox.UniqueID);

        }
        /// <summary>
        /// Builds a dropdown of preset parameter names beside a 5-character textbox. Choosing a
        /// preset copies its value into the textbox; choosing "custom" focuses the textbox so the
        /// user can type.
        /// </summary>
        private void AddDynamicParameter(string current)
        {
            Literal HeaderLiteral = new Literal();
            HeaderLiteral.Text = MakeStrong("Dynamic Parameter: ");

            DropDownList EditorDynamicParameter = new DropDownList();
            EditorDynamicParameter.Items.Add(new ListItem("[None - Use Default]", ""));
            EditorDynamicParameter.Items.Add(new ListItem("id", "id"));
            EditorDynamicParameter.Items.Add(new ListItem("ekfrm", "ekfrm"));
            EditorDynamicParameter.Items.Add(new ListItem("custom", "custom"));

            TextBox edp_text = new TextBox();

            // A blank value or "None" selects the default entry. Any value other than the presets
            // selects "custom" and is left in the textbox. Example: "pid" selects index 3 and
            // shows "pid".
            switch (current)
            {
                case "":
                    EditorDynamicParameter.SelectedIndex = 0;
                    break;
                case "None":
                    EditorDynamicParameter.SelectedIndex = 0;
                    break;
                case "id":
                    EditorDynamicParameter.SelectedIndex = 1;
                    break;
                case "ekfrm":
                    EditorDynamicParameter.SelectedIndex = 2;
                    break;
                default:
                    EditorDynamicParameter.SelectedIndex = 3;
                    break;
            }

            edp_text.Text = current;
            edp_text.MaxLength = 5;
            edp_text.Attributes.Add("size", "5");
            Literal BRLiteral = new Literal();

            this.Controls.Add(HeaderLiteral);
            this.Controls.Add(EditorDynamicParameter);
            this.Controls.Add(edp_text);


            InsertBR();

            // This is read after the textbox joins the tree, so the id carries any container
            // prefix.
            dp_key = edp_text.ClientID;
            this.ViewState.Add(IdentityDynamicParameter, dp_key);

            StringBuilder scriptBuilder = new StringBuilder();
            scriptBuilder.Append("var txtBox = document.getElementById('" + edp_text.ClientID + "');");
            scriptBuilder.Append("var selBox = document.getElementById('" + EditorDynamicParameter.ClientID + "');");
            scriptBuilder.Append("if( selBox.value == 'custom' ) { txtBox.focus(); } else {");
            scriptBuilder.Append("txtBox.value = selBox.value; }");

            // The script runs in the browser on each selection change and writes the textbox value
            // only on the client.
            EditorDynamicParameter.Attributes.Add("onchange", scriptBuilder.ToString());
        }

        private void AddDisplayList(string displayVal)
        {
            Literal HeaderLiteral = new Literal();
            HeaderLiteral.Text = MakeStrong("Display: ");

            HtmlSelect EditorDisplayType = new HtmlSelect();
            EditorDisplayType.Items.Add(new ListItem("Navigation", "ecmNavigation"));
            EditorDisplayType.Items.Add(new ListItem("Teaser", "ecmTeaser"));
            EditorDisplayType.Items.Add(new ListItem("UnOrderedList", "ecmUnOrderedList"));

            this.Controls.Add(HeaderLiteral);
            this.Controls.Add(EditorDisplayType);
            InsertBR();

            // An unknown or empty value falls back to Navigation, index 0.
            switch (displayVal)
            {
                case "ecmNavigation":
                    EditorDisplayType.SelectedIndex = 0;
                    break;
                case "ecmTeaser":
                    EditorDisplayType.SelectedIndex = 1;
                    break;
                case "ecmUnOrderedList":
                    EditorDisplayType.SelectedIndex = 2;
                    break;
                default:
                    EditorDisplayType.SelectedIndex = 0;
                    break;
            }

            // The UniqueID is saved here. It is the posted name, so the Get method uses it as the
            // form key directly.
            this.ViewState.Add(DisplayValue, EditorDisplayType.UniqueID);

        }

        private void AddCalendarViewList(string displayVal)
        {
            Literal HeaderLiteral = new Literal();

            HeaderLiteral.Text = MakeStrong("View: ");

            HtmlSelect EditorDisplayType = new HtmlSelect();
            EditorDisplayType.Items.Add(new ListItem("Month", "Month"));
            EditorDisplayType.Items.Add(new ListItem("Day", "Day"));
            EditorDisplayType.Items.Add(new ListItem("Inline", "Inline"));
            EditorDisplayType.Items.Add(new ListItem("MonthUpWithEvent", "MonthUpWithEvent"));

            this.Controls.Add(HeaderLiteral);
            this.Controls.Add(EditorDisplayType);
            InsertBR();

            // An unknown or empty value falls back to Month, index 0.
            switch (displayVal)
            {
                case "Month":
                    EditorDisplayType.SelectedIndex = 0;
                    break;
                case "Day":
                    EditorDisplayType.SelectedIndex = 1;
                    break;
                case "Inline":
                    EditorDisplayType.SelectedIndex = 2;
                    break;
                case "MonthUpWithEvent":
                    EditorDisplayType.SelectedIndex = 3;
                    break;
                default:
                    EditorDisplayType.SelectedIndex = 0;
                    break;
            }

            // Read back through GetCalendarDisplayValue using the saved UniqueID as the form key.
            this.ViewState.Add(CalendarDisplayValue, EditorDisplayType.UniqueID);

        }


        private string MakeStrong(string input)
        {
            return "<strong>" + input + "</strong>";
        }
        /// <summary>
        /// These getters need the matching Add method to have run on an earlier request, so that
        /// the view-state entry names a form field that was posted.
        /// </summary>
        private string GetDynamicParameterValue()
        {
            return (Page.Request.Form[ViewState[IdentityDynamicParameter].ToString()].ToString());
        }

        private string GetDisplayValue()
        {
            return (Page.Request.Form[ViewState[DisplayValue].ToString()].ToString());
        }
        private string GetCalendarDisplayValue()
        {
            return (Page.Request.Form[ViewState[CalendarDisplayValue].ToString()].ToString());
        }

        /// <summary>
        /// Creates the APIs used by OnPreRender and the Sync helpers, then clears the tree and adds
        /// only the hidden frame. The property inputs are added later, by SyncChanges.
        /// </summary>
        protected override void CreateChildControls()
        {

            this.m_refContentApi = new Jallavik.Cms.ContentAPI();
            this.m_refCalendarApi = new Jallavik.Cms.CalendarAPI(this.m_refContentApi.RequestInformationRef);
            this.Controls.Clear();

            AddEkFrame();
        }



        protected override void RenderContents(HtmlTextWriter writer)
        {
            // The title and label are recomputed from CurrentControlType at render time, so they
            // match whichever Sync helper ran last. The label is written before the child
            // controls.
            SetDisplayProperties();
            writer.Write(PropertyDescription);
            base.RenderContents(writer);
        }
        /// <summary>
        /// Caches WebPartToEdit in wp and removes the chrome from both the part and this editor. It
        /// returns false when no part is being edited; ApplyChanges then returns false and
        /// SyncChanges does nothing.
        /// </summary>
        protected bool GetGenericWebPart()
        {
            wp = WebPartToEdit;
            if (wp == null)
                return false;

            WebPartToEdit.ChromeType = PartChromeType.None;
            this.ChromeType = PartChromeType.None;
            return true;
        }
        protected void SetDisplayProperties()
        {
            // The RSS aggregator has no case here, so for it the title is left as it was and
            // PropertyDescription stays unset.
            switch (CurrentControlType)
            {
                case EkControlType.Blog:
                    this.Title = "Blog";
                    PropertyDescription = MakeStrong("Blog ID: ");
                    break;
                case EkControlType.Calendar:
                    this.Title = "Calendar";
                    PropertyDescription = MakeStrong("Calendar ID: ");
                    break;
                case EkControlType.Collection:
                    this.Title = "Collection";
                    PropertyDescription = MakeStrong("Collection ID: ");
                    break;
                case EkControlType.ContentBlock:
                    this.Title = "Content Block";
                    PropertyDescription = MakeStrong("Content Title: ");
                    break;
                case EkControlType.FormBlock:
                    this.Title = "Form Block";
                    PropertyDescription = MakeStrong("Form Title: ");
                    break;
                case EkControlType.ListSummary:
                    this.Title = "List Summary";
                    PropertyDescription = MakeStrong("Folder ID: ");
                    break;
                case EkControlType.ThreadedDiscussion:
                    this.Title = "Threaded Discussion";
                    PropertyDescription = MakeStrong("Forum ID: ");
                    break;
            }
        }

        public override bool ApplyChanges()
        {
            // EnsureChildControls runs first so the API objects exist. The method returns true as
            // soon as one helper recognizes the part's type.
            this.EnsureChildControls();
            if (GetGenericWebPart())
            {
                if (ApplyRssAggregator())
                    return true;
                if (ApplyBlog())
                    return true;
                if (ApplyCalendar())
                    return true;
                if (ApplyCollection())
                    return true;
                if (ApplyContentBlock())
                    return true;
                if (ApplyListSummary())
                    return true;
                if (ApplyFormBlock())
                    return true;
                if (ApplyThreadedDiscussion())
                    return true;
            }

            return false;
        }

        private bool ApplyRssAggregator()
        {
            RssAggregator r = wp as RssAggregator;

            if (r == null)
                return false;

            // Both form keys come from view-state entries that AddTextboxValue wrote during
            // SyncRssAggregator.
            r.URL = this.Page.Request.Form[this.ViewState[IdentityStringValue].ToString()].ToString();
            int parse = 0;
            // A non-numeric Max Items value leaves MaxResults at 0, because TryParse sets its out
            // value to 0 on failure.
            int.TryParse(this.Page.Request.Form[this.ViewState[MaxItemsValue].ToString()].ToString(), out parse);
            r.MaxResults = parse;
            r.Fill();
            return true;
        }
        private bool ApplyBlog()
        {
            Blog b = wp as Blog;
            if (b == null)
                return false;

            // Convert.ToInt64 turns a missing (null) form value into 0, and non-numeric text
            // throws FormatException. The other Apply helpers read the id the same way.
            b.BlogID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);

            return true;
        }
        private bool ApplyCalendar()
        {
            Calendar c = wp as Calendar;
            if (c == null)
                return false;

            c.DefaultCalendarID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);
            // The view comes from the select that AddCalendarViewList registered, read through its
            // saved posted name.
            c.DisplayType = GetCalendarDisplayValue();

            return true;
        }
        private bool ApplyCollection()
        {
            Collection co = wp as Collection;
            if (co == null)
                return false;

            co.DefaultCollectionID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);
            co.DisplayXslt = GetDisplayValue();

            return true;
        }
        private bool ApplyContentBlock()
        {
            ContentBlock cont = wp as ContentBlock;
            if (cont == null)
                return false;

            cont.DefaultContentID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);

            return true;
        }
        private bool ApplyFormBlock()
        {
            FormBlock fr = wp as FormBlock;
            if (fr == null)
                return false;

            fr.DefaultFormID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);

            return true;
        }
        private bool ApplyListSummary()
        {
            ListSummary li = wp as ListSummary;
            if (li == null)
                return false;

            li.FolderID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);
            li.DisplayXslt = GetDisplayValue();

            return true;
        }
        private bool ApplyThreadedDiscussion()
        {
            Forum fo = wp as Forum;
            if (fo == null)
                return false;

            fo.BoardID = Convert.ToInt64(this.Page.Request.Form[GetIdentityStringValue(false)]);

            return true;
        }


        public override void SyncChanges()
        {
            // The editing controls are created during this call, so they exist only when
            // SyncChanges runs.
            this.EnsureChildControls();
            if (GetGenericWebPart())
            {
                if (SyncRssAggregator())
                    return;
                if (SyncBlog())
                    return;
                if (SyncCalendar())
                    return;
                if (SyncCollection())
                    return;
                if (SyncContentBlock())
                    return;
                if (SyncFormBlock())
                    return;
                if (SyncListSummary())
                    return;
                if (SyncThreadedDiscussion())
                    return;
            }
        }

        private bool SyncContentBlock()
        {
            ContentBlock cont = wp as ContentBlock;
            if (cont == null)
                return false;

            // Fill loads the item, so its folder can seed the popup context and its title can seed
            // the span.
            cont.Fill();

            if (cont.EkItem != null)
            {
                this.ActiveFolderID = cont.EkItem.FolderId;
            }

            this.ItemID = cont.DefaultContentID;
            this.StartingFolderID = cont.StartingFolderID;

            CurrentControlType = EkControlType.ContentBlock;

            // SetElementTitle must come before AddContentSelector, which copies the title markup
            // into the tree.
            SetElementTitle(cont.EkItem != null ? cont.EkItem.Title : string.Empty);

            // The hidden field starts with the current id, so the id is posted back unchanged if
            // the user picks nothing.
            AddHiddenIdentityStringValue(cont.DefaultContentID.ToString());

            AddContentSelector();

            return true;
        }
        private bool SyncFormBlock()
        {
            FormBlock fr = wp as FormBlock;
            if (fr == null)
                return false;

            fr.Fill();

            if (fr.EkItem != null)
            {
                this.ActiveFolderID = fr.EkItem.FolderId;
            }

            // StartingFolderID is not set here, so the popup URL uses whatever value the field
            // already holds.
            this.ItemID = fr.DefaultFormID;

            CurrentControlType = EkControlType.FormBlock;

            SetElementTitle(fr.EkItem != null ? fr.EkItem.Title : string.Empty);

            AddHiddenIdentityStringValue(fr.DefaultFormID.ToString());

            AddContentSelector();

            return true;
        }

        private bool SyncRssAggregator()
        {
            RssAggregator r = wp as RssAggregator;

            if (r == null)
                return false;

            r.Fill();

            // This builds label and textbox pairs for the URL and the maximum item count. No
            // selector button or hidden identity field is created for this type.
            CurrentControlType = EkControlType.RssAggregator;
            AddLiteral("URL");
            InsertBR();
            AddTextboxValue(r.URL, IdentityStringValue);
            InsertBR();
            AddLiteral("Max Items");
            AddTextboxValue(r.MaxResults.ToString(), MaxItemsValue);
            InsertBR();

            return true;
        }
        private bool SyncBlog()
        {
            Blog b = wp as Blog;
            if (b == null)
                return false;

            b.Fill();

            this.ItemID = b.BlogID;

            CurrentControlType = EkControlType.Blog;
            // Blog and forum titles come from the folder whose id is the part's id.
            SetElementTitle(this.m_refContentApi.GetFolderById(b.BlogID).Name);


            AddHiddenIdentityStringValue(b.BlogID.ToString());

            AddContentSelector();
            return true;
        }
        private bool SyncCalendar()
        {
            Calendar c = wp as Calendar;
            if (c == null)
                return false;

            c.Fill();

            this.ItemID = c.DefaultCalendarID;

            CurrentControlType = EkControlType.Calendar;
            // The calendar's title span shows its numeric id rather than a name.
            SetElementTitle(c.DefaultCalendarID.ToString());

            AddHiddenIdentityStringValue(c.DefaultCalendarID.ToString());

            AddContentSelector();
            // The view dropdown follows the selector button, and its posted name is saved for
            // GetCalendarDisplayValue.
            AddCalendarViewList(c.DisplayType);

            return true;
        }
        private bool SyncCollection()
        {
            Collection co = wp as Collection;
            if (co == null)
                return false;

            co.Fill();

            this.ItemID = co.DefaultCollectionID;

            CurrentControlType = EkControlType.Collection;
            SetElementTitle(co.Title);

            AddHiddenIdentityStringValue(co.DefaultCollectionID.ToString());

            AddContentSelector();
            AddDisplayList(co.DisplayXslt);

            return true;
        }
        private bool SyncListSummary()
        {
            ListSummary li = wp as ListSummary;
            if (li == null)
                return false;

            li.Fill();

            this.ItemID = li.FolderID;
            // The item is a folder here, so its parent becomes ActiveFolderID. The popup opens in
            // that parent when it is non-zero and differs from StartingFolderID.
            this.ActiveFolderID = this.m_refContentApi.GetParentIdByFolderId(li.FolderID);
            
            CurrentControlType = EkControlType.ListSummary;
            SetElementTitle(li.FolderID.ToString());

            AddHiddenIdentityStringValue(li.FolderID.ToString());

            AddContentSelector();
            AddDisplayList(li.DisplayXslt);

            return true;
        }
        private bool SyncThreadedDiscussion()
        {
            Forum fo = wp as Forum;
            if (fo == null)
                return false;

            fo.Fill();

            this.ItemID = fo.BoardID;

            CurrentControlType = EkControlType.ThreadedDiscussion;
            SetElementTitle(this.m_refContentApi.GetFolderById(fo.BoardID).Name);

            AddHiddenIdentityStringValue(fo.BoardID.ToString());

            AddContentSelector();

            return true;
        }
    }
}
