using System;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.ComponentModel;
using System.Web;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Pager control.
    /// </summary>
    [ParseChildren(true)]
    [PersistChildren(false)]
    public abstract class PagerBase : CompositeDataBoundWidgetBase, IPager
    {
        private string pageableControlID;
        /// <summary>
        /// ID of the control that can be paged that this pager will display paging links for.
        /// </summary>
        [DefaultValue("")]
        public string PageableControlID
        {
            get { return pageableControlID; }
            set { pageableControlID = value; }
        }

        private int resultsPerPage;
        /// <summary>
        /// Number of results per page to display.
        /// </summary>
        [DefaultValue(10)]
        public int ResultsPerPage
        {
            get { return resultsPerPage; }
            set { resultsPerPage = value; }
        }

        private int trailingPageCount;
        /// <summary>
        /// Number of page links to display after the current page.
        /// </summary>
        [DefaultValue(5)]
        public int TrailingPageCount
        {
            get { return trailingPageCount; }
            set { trailingPageCount = value; }
        }

        private int leadingPageCount;
        /// <summary>
        /// Number of page links to display before the current page.
        /// </summary>
        [DefaultValue(5)]
        public int LeadingPageCount
        {
            get { return leadingPageCount; }
            set { leadingPageCount = value; }
        }

        /// <summary>
        /// Constructor for this control.
        /// </summary>
        public PagerBase()
        {
            // These defaults must match the DefaultValue attributes, or the designer will not
            // persist values equal to the real defaults.
            resultsPerPage = 10;
            trailingPageCount = 5;
            leadingPageCount = 5;
        }

        /// <summary>
        /// Enabled property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool Enabled
        {
            get;
            set;
        }

        /// <summary>
        /// CssClass property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string CssClass
        {
            get
            {
                return base.CssClass;
            }
            set
            {
                base.CssClass = value;
            }
        }

        /// <summary>
        /// DataMember property.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string DataMember
        {
            get
            {
                return base.DataMember;
            }
            set
            {
                base.DataMember = value;
            }
        }

        /// <summary>
        /// DataSource property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override object DataSource
        {
            get
            {
                return base.DataSource;
            }
            set
            {
                base.DataSource = value;
            }
        }

        /// <summary>
        /// DataSourceID property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string DataSourceID
        {
            get
            {
                return base.DataSourceID;
            }
            set
            {
                base.DataSourceID = value;
            }
        }

        /// <summary>
        /// ViewStateMode property
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ViewStateMode ViewStateMode
        {
            get
            {
                return base.ViewStateMode;
            }
            set
            {
                base.ViewStateMode = value;
            }
        }

        /// <summary>
        /// EnableViewState property.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override bool EnableViewState
        {
            get
            {
                return base.EnableViewState;
            }
            set
            {
                base.EnableViewState = value;
            }
        }

        /// <summary>
        /// OnInit event.
        /// </summary>
        /// <param name="e">Event options.</param>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);

            if (!DesignMode)
            {
                Jallavik.Cms.Interfaces.Context.ICmsContextService contextService = ServiceFactory.CreateCmsContextService();
                ITemplateService templateService = ViewFactory.CreateTemplateService();
                // The template is loaded in Init so its child controls exist before view state and
                // postback data are applied.
                ItemTemplate = templateService.Load(this, contextService.ServerControlTemplatePath + "/ZenteTo/Pager.ascx");
            }
        }

        /// <summary>
        /// OnLoad event.
        /// </summary>
        /// <param name="e">Event options.</param>
        protected override void OnLoad(EventArgs e)
        {
            // The pageable control is found through HttpContext.Items under "jallavik:ui:control:"
            // plus its ID, so it must have stored itself there before this pager's Load runs. An
            // empty ID, a missing entry or a non-IPageable entry leaves the pager unlinked.
            pageableControl = !string.IsNullOrWhiteSpace(pageableControlID) && HttpContext.Current.Items["jallavik:ui:control:" + pageableControlID] is IPageable ? (IPageable)HttpContext.Current.Items["jallavik:ui:control:" + pageableControlID] : null;
            if (pageableControl != null)
            {
                // After linking, the pageable control supplies page info through SetPageInfo and
                // receives SetPage callbacks.
                pageableControl.AddPager(this);
            }

            base.OnLoad(e);
        }

        /// <summary>
        /// Render
        /// </summary>
        /// <param name="writer">HtmlTextWriter that pager will be rendered in.</param>
        protected override void Render(HtmlTextWriter writer)
        {
            this.Page.VerifyRenderingInServerForm(this);

            base.Render(writer);
        }

        /// <summary>
        /// Event for when a page change occurs.
        /// </summary>
        public event PageChangedHandler PageChanged;

        /// <summary>
        /// Sest the page number that is being navigated to.
        /// </summary>
        /// <param name="pageIndex">The number of the page being navigated to.</param>
        public void SetPage(int pageIndex)
        {
            // SetPage assumes SetPageInfo has already run, because pageInfo is null until then.
            pageInfo.CurrentPageIndex = pageIndex;
            // ResultsPerPage is written back on every change, so this pager's setting overrides
            // any value the pageable control placed in the page info.
            pageInfo.ResultsPerPage = resultsPerPage;

            if (PageChanged != null)
            {
                PageChanged(pageInfo);
            }
        }

        /// <summary>
        /// Set the page info associated with this pager control.
        /// </summary>
        /// <param name="pageInfo">The page info object for this pager control.</param>
        public void SetPageInfo(PageInfo pageInfo)
        {
            this.pageInfo = pageInfo;
            // The shared PageInfo object is modified in place, so every holder of that reference
            // sees this pager's ResultsPerPage.
            this.pageInfo.ResultsPerPage = resultsPerPage;
            this.DataItem = pageInfo;
            // Binding right away fills the pager template before PreRender, so WidgetBase does not
            // bind it a second time.
            DataBind();
        }

        /// <summary>
        /// CreateDesignModeControls
        /// </summary>
        protected override void CreateDesignModeControls()
        {
            // In design mode the pageable control is searched only in this pager's naming
            // container, while at run time HttpContext.Items is used.
            string subHeading = (string.IsNullOrWhiteSpace(PageableControlID)) ? "Pager isn't connected to a controller. Please set the PageableControlID to the ID of a controller." :
                (this.NamingContainer.FindControl(pageableControlID) is IPageable) ? "Pager for \"" + PageableControlID + "\"." : "PageableControlID points to a non-pageable control.";

            Controls.Add(new LiteralControl(string.Format(@"
                <div>
                    <strong>{0}</strong>
                    <p>{1}</p>
                </div>
            ", ID, subHeading)));
        }

        private IPageable pageableControl;
        private PageInfo pageInfo;
    }
}
