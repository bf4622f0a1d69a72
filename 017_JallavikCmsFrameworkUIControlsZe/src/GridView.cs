using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Newtonsoft.Json;
using System.Reflection;
using Jallavik.Cms.Exceptions;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{    
    /// <summary>
    /// ParseChildren(true) makes inner markup such as Columns set properties instead of becoming
    /// child controls.
    /// </summary>
    [ParseChildren(true)]    
    [Designer(typeof(ZenteToControlDesigner))]    
    [ToolboxBitmap(typeof(GridView), "Resources.Jallavik.bmp")]    
    [ToolboxData("<{0}:GridView runat=server></{0}:GridView>")]
    /// <summary>
    /// A drop-in alternative for the System.Web.UI.WebControls.GridView control.  This control uses the 
    /// Jallavik Developer Framework and 
    /// jQueryUI (http://jqueryui.com/) with Jallavik's CMS Dashboard UI theme to enhance the functionality and
    /// aesthetics of the baseline GridView control.
    /// </summary>
    /// <example>
    /// <code lang='ASPX'>
    /// &lt;%@ Control language="C#" AutoEventWireup="true" Inherits="ZenteTo_GridView" %&gt;
    /// &lt;%@ Register TagPrefix="zenteTo" Namespace="Jallavik.Cms.Framework.UI.Controls.ZenteTo" Assembly="Jallavik.Cms.Framework.UI.Controls.ZenteTo" %&gt;
    /// 
    /// &lt;zenteTo:GridView ID="GridView1" runat="server"&gt;
    ///     &lt;Columns&gt;
    ///         &lt;asp:BoundField HeaderText="Col 1" DataField="Col1" /&gt;
    ///         &lt;asp:BoundField HeaderText="Col 2" DataField="Col2" /&gt;
    ///         &lt;asp:BoundField HeaderText="Col 3" DataField="Col3" /&gt;
    ///     &lt;/Columns&gt;
    /// &lt;/zenteTo:GridView&gt;
    /// </code>
    /// </example>
    public class GridView : System.Web.UI.WebControls.GridView
    {
        /// <summary>
        /// Tracks whether this table has rows or not.  If it doesn't have rows, the GridView will not 
        /// be rendered or be changed by Jallavik's GridView control.
        /// </summary>
        private bool hasRows;        
        /// <summary>
        /// The posted sort and dirty-field state is parsed at most once per request. The flags
        /// below record whether that has happened.
        /// </summary>
        private List<GridViewDirtyFields> dirtyFields;
        private GridViewSortingData sortingData;
        private bool isDirtyFieldsDeserialized;
        private bool isSortingDataDeserialized;

        /// <summary>
        /// ClientID keeps the field name distinct per grid, so several grids on one page post
        /// separately. It must match the hidden input name written in Render.
        /// </summary>
        private string SortingDataFieldName {
            get {
                return "ZenteToGridViewSortingData_" + this.ClientID;
            }
        }

        /// <summary>
        /// Holds the sorting data object for this control.
        /// </summary>
        internal GridViewSortingData SortingData {
            get {
                // On postback the form is read on first access only. If the field is absent or
                // empty, the default object from the constructor stays in place. The flag is set
                // either way, so the form is never read twice.
                if (Page.IsPostBack && !isSortingDataDeserialized) {
                    // GetValues returns null when the field was not posted. If the name was posted
                    // more than once, only the first value is used.
                    string data = System.Web.HttpContext.Current.Request.Form.GetValues(this.SortingDataFieldName) == null ? null : System.Web.HttpContext.Current.Request.Form.GetValues(this.SortingDataFieldName).GetValue(0).ToString();

                    if (!string.IsNullOrEmpty(data)) {
                         sortingData = JsonConvert.DeserializeObject<GridViewSortingData>(data);
                    }
                    
                    isSortingDataDeserialized = true;
                }
                return sortingData;
            }
        }

        internal string DirtyFieldsFieldName
        {
            get
            {
                return "ZenteToGridViewDirtyFieldData_" + ClientID;
            }
        }
        /// <summary>
        /// Gets a list of fields and modified contet IDs.
        /// </summary>
        internal List<GridViewDirtyFields> DirtyFields
        {
            get
            {
                if (Page.IsPostBack && !isDirtyFieldsDeserialized)
                {
                    // If nothing is posted, this stays the empty list created in the constructor.
                    string serializedDirtyFields = System.Web.HttpContext.Current.Request.Form[DirtyFieldsFieldName];
                    if (!string.IsNullOrEmpty(serializedDirtyFields))
                    {
                        dirtyFields = JsonConvert.DeserializeObject<List<GridViewDirtyFields>>(serializedDirtyFields);
                    }
                    isDirtyFieldsDeserialized = true;
                }

                return dirtyFields;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating if Jallavik's GridView is enabled.
        /// </summary>
        [DefaultValue(true)]
        [Category("ZenteTo")]
        public bool ZenteToEnabled {
            get {
                // Without a stored value this reads false. The constructor assigns true before
                // view state tracking starts, so that value is not saved and is reapplied on each
                // request.
                bool value = false;

                if(ViewState["ZenteToEnabled"] != null) {
                    value = (bool)ViewState["ZenteToEnabled"];
                }

                return value;
            }
            set {
                ViewState["ZenteToEnabled"] = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating if Jallavik's GridView should have resizable columns enabled.
        /// </summary>
        [DefaultValue(false)]
        [Category("ZenteTo")]
        public bool ZenteToAllowResizableColumns {
            get {
                bool value = false;

                if(ViewState["ZenteToAllowResizableColumns"] != null) {
                    value = (bool)ViewState["ZenteToAllowResizableColumns"];
                }

                return value;
            }
            set {
                ViewState["ZenteToAllowResizableColumns"] = value;
            }
        }

        /// <summary>
        /// Gets or sets the column's sort direction.
        /// </summary>
        [Category("ZenteTo")]
        [DefaultValue(EkEnumeration.OrderByDirection.Ascending)]
        public EkEnumeration.OrderByDirection ZenteToOrderByDirection {
            get {
                // Reads go through SortingData, so on postback they return the posted state. A
                // value set in code after the first access overrides it.
                return SortingData.OrderByDirection;
            }
            set {
                SortingData.OrderByDirection = value;
            }
        }

        /// <summary>
        /// Gets or sets the column's sort text.
        /// </summary>
        [Category("ZenteTo")]
        public string ZenteToOrderByFieldText {
            get {
                return SortingData.OrderByFieldText;
            }
            set {
                SortingData.OrderByFieldText = value;
            }
        }

        /// <summary>
        /// Gets or sets if Jallavik's GridView should persist row values during data binding events (data binding.)
        /// </summary>
        [DefaultValue(true)]
        [Category("ZenteTo")]
        public bool ZenteToPersistColumnValues { get; set; }

        /// <summary>
        /// Gets or sets Jallavik's GridView paging information.
        /// </summary>
        [Category("ZenteTo")]
        public Jallavik.Cms.PagingInfo ZenteToPagingInfo
        {
            get 
            { 
                // Returns null until a value is assigned.
                Jallavik.Cms.PagingInfo value = null;

                if(ViewState["ZenteToPagingInfo"] != null) {
                    value = (Jallavik.Cms.PagingInfo)ViewState["ZenteToPagingInfo"]; 
                }

                return value;
            }
            set { 
                // PageSize is kept in step with RecordsPerPage. Value must not be null.
                this.PageSize = value.RecordsPerPage;
                ViewState["ZenteToPagingInfo"] = value;
            }
        }

        /// <summary>
        /// A controller that analyzes the passed in columns, determines their type, and creates 
        /// a type-specific instantiation.
        /// </summary>
        [Category("ZenteTo")]
        public GridViewZenteToColumns ZenteToColumns { get; set; }

        /// <summary>
        /// Creates a new GridView control.  The base constructor is called, which is really the 
        /// constructor for a System.Web.UI.WebControls.GridView control.
        /// </summary>
        public GridView() : base() 
        {
            this.hasRows = false;
            this.ZenteToColumns = new GridViewZenteToColumns(this);
            this.dirtyFields = new List<GridViewDirtyFields>();
            this.isDirtyFieldsDeserialized = false;
            this.sortingData = new GridViewSortingData();
            this.isSortingDataDeserialized = false;

            // These run on every request. Markup and later code can still override them.
            this.ZenteToEnabled = true;
            this.ZenteToAllowResizableColumns = false;
            this.ZenteToPersistColumnValues = true;
        }

        /// <summary>
        /// Raised when you click a page number link or a pagination link, such as Next, Previous, First, and Last.
        /// </summary>
        [Category("ZenteTo")]
        public event EventHandler<GridViewZenteToThemePageChangedEventArgs> ZenteToPageChanged;

        /// <summary>
        /// Raised when you click on a sortable column link.
        /// </summary>
        [Category("ZenteTo")]
        public event EventHandler<GridViewZenteToThemeSortChangedEventArgs> ZenteToSortChanged;

        internal event EventHandler<System.Web.UI.WebControls.GridViewRowEventArgs> ZenteToAfterRowDataBound;

        protected override void OnInit(EventArgs e) {
            Jallavik.Cms.Interfaces.Context.ICmsContextService contextService = ServiceFactory.CreateCmsContextService();
            // The pager template is loaded from the CMS server-control template path before base
            // initialisation.
            PagerTemplate = this.Page.LoadTemplate(contextService.ServerControlTemplatePath + "/ZenteTo/GridViewPager.ascx");
            base.OnInit(e);
            // Set after base.OnInit, so these values win over anything declared in markup.
            AllowPaging = true;
            AllowSorting = true;
            UseAccessibleHeader = true;
            GridLines = GridLines.None;
        }

        /// <summary>
        /// Called when the Sort method is executed, but before the sorting operation.
        /// </summary>
        /// <param name="e">
        /// A GridViewSortEventArgs that contains event data.
        /// </param>
        protected override void OnSorting(GridViewSortEventArgs e) {
            if(ZenteToEnabled) {
                this.ZenteToPersistColumnValues = true;

                //  raising ZenteToSortChanged
                if(this.ZenteToSortChanged != null) {
                    // The arguments come from SortingData, so on postback they carry the sort the
                    // client posted, not the GridViewSortEventArgs values.
                    this.ZenteToSortChanged(this, new GridViewZenteToThemeSortChangedEventArgs {
                        OrderByDirection = this.ZenteToOrderByDirection,
                        OrderByFieldText = this.ZenteToOrderByFieldText
                    });
                }
                // Cancelling stops the base grid from sorting through its data source. Handlers of
                // ZenteToSortChanged are expected to rebind. base.OnSorting still runs so Sorting
                // subscribers see the event.
                e.Cancel = true;
            }
            base.OnSorting(e);
        }

        /// <summary>
        /// Determines whether an event is an event of the data control and whether the event should be 
        /// passed up to the page.
        /// </summary>
        /// <param name="source">
        /// The source of the event.
        /// </param>
        /// <param name="e">
        /// An EventArgs that contains event data.
        /// </param>
        /// <returns>
        /// True if the event is passed up to the page.
        /// </returns>
        protected override bool OnBubbleEvent(object source, EventArgs e) {
            // Page changes bubbled up from the pager template raise ZenteToPageChanged. They are
            // still passed to the base below.
            if(e is GridViewZenteToThemePageChangedEventArgs) {
                this.ZenteToPersistColumnValues = true;
                
                //  raising ZenteToPageChanged
                if(this.ZenteToPageChanged != null) {
                    this.ZenteToPageChanged(this, e as GridViewZenteToThemePageChangedEventArgs);
                }
            }

            if(e is GridViewSelectedIndexChangedEventArgs) {

                // ColumnId indexes ZenteToColumns. If that column is not the expected field type,
                // the cast yields null and the event is ignored here.
                var column = ZenteToColumns[((GridViewSelectedIndexChangedEventArgs)e).ColumnId] as RadioButtonField;

                if (column != null) {
                    column.RaiseZenteToSelectedIndexChanged(e as GridViewSelectedIndexChangedEventArgs);
                }
            }
            if (e is GridViewCheckedChangedEventArgs) {
                var column = ZenteToColumns[((GridViewCheckedChangedEventArgs)e).ColumnId] as CheckBoxField;
                if (column != null) {
                    column.RaiseZenteToCheckedChanged(e as GridViewCheckedChangedEventArgs);
                }
            }
            if (e is GridViewSelectListFieldIndexChangedEventArgs) {
                var column = ZenteToColumns[((GridViewSelectListFieldIndexChangedEventArgs)e).ColumnId] as SelectListField;
                if (column != null) {
                    column.RaiseZenteToSelectListFieldIndexChanged(e as GridViewSelectListFieldIndexChangedEventArgs);
                }
            }

            // Every event, handled or not, continues to the base implementation.
            return base.OnBubbleEvent(source, e);
        }

        /// <summary>
        /// Raises the RowCreated event.
        /// </summary>
        /// <param name="e">A GridViewRowEventArgs that contains the event data.</param>
        protected override void OnRowCreated(GridViewRowEventArgs e)
        {
            if (ZenteToEnabled)
            {
                // Any data row counts, whether bound now or rebuilt from view state on a postback
                // without rebinding, so Render still writes the grid.
                if(e.Row.RowType == DataControlRowType.DataRow) {
                    this.hasRows = true;
                }

                if (e.Row.RowType == DataControlRowType.Header) {
                    // Add the ResizableColumnWidth for each control
                    foreach (DataControlField column in this.Columns)
                    {
                        Dictionary<string, string> widthContainer = new Dictionary<string, string>();
                        // The header cell index is taken as the column's position in Columns.
                        string columnClientId = e.Row.Cells[Columns.IndexOf(column)].ClientID;
                        widthContainer.Add("id", columnClientId);
                        widthContainer.Add("width", "default");
                        
                        
                            if (this.Page.IsPostBack) {
                                // Hidden inputs sharing one name post as a comma-joined list.
                                // Wrapping it in brackets makes a JSON array, e.g.
                                // {"id":"a","width":"120"},{"id":"b","width":"default"} becomes [
                                // ... ]. If the field is absent, this becomes "[]", an empty list.
                                var formData = System.Web.HttpContext.Current.Request.Form["zenteto-resizable-column-width"];
                                var postbackWidthList = JsonConvert.DeserializeObject<List<Dictionary<string, string>>>("[" + formData + "]");

                                postbackWidthList.ForEach(postBackData =>
                                {
                                    if (postBackData["id"] == columnClientId) {
                                        // Replaces the default width with the posted one, so
                                        // widths survive the postback.
                                        widthContainer.Remove("width");
                                        widthContainer.Add("width", postBackData["width"]);
                                    }
                                });
                            }
                       

                        LiteralControl literal = new LiteralControl();
                        // The value is in a single-quoted attribute and the JSON contains quotes,
                        // so it is attribute-encoded.
                        literal.Text = "<input type=\"hidden\" class=\"zenteto-resizable-column-width\" name=\"zenteto-resizable-column-width\" value='" + System.Web.HttpUtility.HtmlAttributeEncode(JsonConvert.SerializeObject(widthContainer)) + "' />";
                        e.Row.Cells[Columns.IndexOf(column)].Controls.Add(literal);

                        // Add the button/sorting for each column
                        if (string.IsNullOrEmpty(column.SortExpression)) {
                            LiteralControl controlLiteral = new LiteralControl();
                            controlLiteral.Text = column.HeaderText;
                            e.Row.Cells[Columns.IndexOf(column)].Controls.Add(controlLiteral);
                        }
                        else {
                            LiteralControl controlLiteral = new LiteralControl();
                            controlLiteral.Text = "<input type=\"hidden\" class=\"zenteto-sort-expression\" value=\"" + column.SortExpression + "\" />";
                            e.Row.Cells[Columns.IndexOf(column)].Controls.Add(controlLiteral);

                            //  sortable column
                            List<string> classes = new List<string>();
                            classes.Add("zenteto-sortable-column");

                            // Case-insensitive match against the current sort field. Only the
                            // matching column gets the active state and a direction class.
                            if (this.ZenteToOrderByFieldText.ToLower() != column.SortExpression.ToLower()) {
                                classes.Add("ui-state-default");
                            }
                            else {
                                classes.Add("ui-state-active");

                                switch (this.ZenteToOrderByDirection) {
                                    case EkEnumeration.OrderByDirection.Descending:
                                        classes.Add("zenteto-sort-descending");
                                        break;
                                    case EkEnumeration.OrderByDirection.Ascending:
                                        classes.Add("zenteto-sort-ascending");
                                        break;
                                    default:
                                        break;
                                }
                            }
                            // This replaces any header CssClass set elsewhere.
                            column.HeaderStyle.CssClass = string.Join(" ", classes.ToArray());
                        }
                    }
                }

                if (e.Row.RowType == DataControlRowType.Pager) {
                    // Fixed IDs give the pager row and cell predictable client IDs under this
                    // grid.
                    e.Row.ID = "PagerRow";
                    e.Row.Cells[0].ID = "PagerCell";
                }
            }

            base.OnRowCreated(e);
        }

        /// <summary>
        /// Raises the System.Web.UI.WebControls.GridView.RowDataBound event.
        /// </summary>
        protected override void OnRowDataBound(GridViewRowEventArgs e) {
            // The base runs first, so page RowDataBound handlers finish before internal listeners
            // see the row.
            base.OnRowDataBound(e);

            if(this.ZenteToAfterRowDataBound != null) {
                this.ZenteToAfterRowDataBound(this, e);
            }
        }

        /// <summary>
        /// Raises the System.Web.UI.WebControls.GridView.DataBound event.
        /// </summary>
        protected override void OnDataBound(EventArgs e)
        {
            base.OnDataBound(e);

            if(ZenteToEnabled)
            {
                if(HeaderRow != null) {
                    // Renders the header row inside a thead element.
                    HeaderRow.TableSection = TableRowSection.TableHeader;
                }

                if(BottomPagerRow != null) {
                    // The base grid hides the pager when there is only one page. This keeps it
                    // shown.
                    BottomPagerRow.Visible = true;
                }
            }
        }

        /// <summary>
        /// Register's Jallavik's GridView CSS and JavaScript.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            // Script and styles are registered only for a visible, enabled grid.
            if(ZenteToEnabled && this.Visible)
            {
                Packages.Jallavik.Controls.ZenteTo.GridView.GridViewCore.Register(this, true);

                StringBuilder JS = new StringBuilder();
                JS.AppendLine("$jallavik(\"#" + ClientID + "\").gridview({");
                // Lowercasing turns "True"/"False" into JavaScript literals.
                JS.AppendLine("   resizableColumns: " + ZenteToAllowResizableColumns.ToString().ToLower() + ",");
                // An unset ZenteToPagingInfo serializes as null.
                JS.AppendLine("   pagingInfo: " + new System.Web.Script.Serialization.JavaScriptSerializer().Serialize(ZenteToPagingInfo) + ",");
                JS.AppendLine("   clientControlId: '" + this.UniqueID + "'");
                JS.AppendLine("});");
                JavaScriptResolver.RegisterJavaScriptBlock(this, JS.ToString(), true);
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// Renders the control as HTML.
        /// </summary>
        protected override void Render(HtmlTextWriter writer) {
            // When no data row was created this request, nothing is written, not even the wrapper
            // or sort field.
            if(this.hasRows) {
                if(this.Visible && ZenteToEnabled) {
                    this.SortingData.OrderByDirection = this.ZenteToOrderByDirection;
                    this.SortingData.OrderByFieldText = this.ZenteToOrderByFieldText;

                    writer.Write("<div class=\"zenteto-control zenteto-gridview\">");
                    // Named SortingDataFieldName so the next postback's SortingData reads it back.
                    // Encoded because the attribute is single-quoted.
                    writer.Write("     <input type='hidden' class='zenteto-gridview-sortingdata' name='" + SortingDataFieldName + "' value='" + System.Web.HttpUtility.HtmlAttributeEncode(JsonConvert.SerializeObject(this.SortingData)) + "' />");
                }

                base.Render(writer);

                if(this.Visible && ZenteToEnabled) {
                    writer.Write("</div>");
                }
            }
        }
    }
}
